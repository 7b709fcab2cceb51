' Loads, saves and authorises one pickup point row by moving values between a single-row DataTable
' and a set of properties. GetRecord fills rsMain from the data layer and copies row 0 into the
' properties. InsertUpdateRecord writes the properties back into row 0 and saves it; when an
' unauthorised record is updated, it first logs each changed field to change history, and
' afterwards it re-reads the properties from the saved row. Pass and Reject reload the row by
' code, stamp the authorisation columns straight into rsMain and save it through the data layer
' without touching the properties. Rejecting a correction also writes back the old values recorded
' in that correction's change-history batch.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

''' <summary>
''' Business layer for one pickup point record. rsMain holds the row, the properties hold the
''' working values, and dCMSPickupPointMst reads and writes the table. Every error is passed to
''' LANVOVEXError with the method name and gModuleName, and the result is thrown.
''' </summary>
Public Class bCMSPickupPointMst
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCMSPickupPointMst"
    'local variable(s) to hold property value(s)
    Dim mvarCode As Integer
    Dim mvarName As String
    Dim mvarAdd1 As String
    Dim mvarAdd2 As String
    Dim mvarAdd3 As String
    ''' <summary>
    ''' This is a String field, but the City property exposes it as Integer, so with Option Strict
    ''' Off every get and set converts the value between the two types.
    ''' </summary>
    Dim mvarCity As String
    ''' <summary>
    ''' The time fields are Object so they can hold Nothing; FillProperties puts Nothing here for a
    ''' DBNull column, and FillRs turns Nothing, DBNull or any non-date back into DBNull.
    ''' </summary>
    Dim mvarFromTime As Object
    Dim mvarToTime As Object
    Dim mvarPickUpCash As Integer
    Dim mvarPickUpClg As Integer
    Dim mvarPickUpTrf As Integer
    Dim mvarContactName As String
    Dim mvarContactPhone As String
    Dim mvarContactMobile As String
    Dim mvarContactEmail As String
    Dim mvarContactFax As String
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer
    Dim mvarEntryNode As Integer
    Dim mvarEntryTime As Object
    Dim mvarAuthoTime As Object
    Dim mvarAuthoNode As Integer
    Dim mvarAuthorised As Integer
    Dim mvarStatus As Integer
    ''' <summary>
    ''' This is read directly by RecordChanges as the operator written to each change-history entry,
    ''' so it must be set before an Update-mode save if the history is to name that operator.
    ''' </summary>
    Dim mvarCorrectionOpr As Integer
    Dim mvarCorrectionSpr As Integer
    ''' <summary>
    ''' WorkingDate is only set by a caller; FillProperties never loads it and FillRs never writes
    ''' it, so it reaches the database only as an argument to change-history entries.
    ''' </summary>
    Dim mvarWorkingDate As Object
    ''' <summary>
    ''' This is the single-row table that every method shares; all reads and writes go through
    ''' Rows(0), and any further rows are ignored.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Only Pass and Reject set this, each message ending in "|", and neither clears it on success,
    ''' so a caller should check the Boolean result before reading it.
    ''' </summary>
    Public strError As String

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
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
    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal Value As String)
            mvarAdd1 = Value
        End Set
    End Property
    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal Value As String)
            mvarAdd2 = Value
        End Set
    End Property
    Public Property Add3() As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal Value As String)
            mvarAdd3 = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter converts the String field to Integer and the setter converts back; the column
    ''' value reaches the field through this conversion in FillProperties and leaves it through it
    ''' again in FillRs.
    ''' </summary>
    Public Property City() As Integer
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As Integer)
            mvarCity = Value
        End Set
    End Property
    Public Property FromTime() As Object
        Get
            FromTime = mvarFromTime
        End Get
        Set(ByVal Value As Object)
            mvarFromTime = Value
        End Set
    End Property
    Public Property ToTime() As Object
        Get
            ToTime = mvarToTime
        End Get
        Set(ByVal Value As Object)
            mvarToTime = Value
        End Set
    End Property
    Public Property PickUpCash() As Integer
        Get
            PickUpCash = mvarPickUpCash
        End Get
        Set(ByVal Value As Integer)
            mvarPickUpCash = Value
        End Set
    End Property
    Public Property PickUpClg() As Integer
        Get
            PickUpClg = mvarPickUpClg
        End Get
        Set(ByVal Value As Integer)
            mvarPickUpClg = Value
        End Set
    End Property
    Public Property PickUpTrf() As Integer
        Get
            PickUpTrf = mvarPickUpTrf
        End Get
        Set(ByVal Value As Integer)
            mvarPickUpTrf = Value
        End Set
    End Property
    Public Property ContactName() As String
        Get
            ContactName = mvarContactName
        End Get
        Set(ByVal Value As String)
            mvarContactName = Value
        End Set
    End Property
    Public Property ContactPhone() As String
        Get
            ContactPhone = mvarContactPhone
        End Get
        Set(ByVal Value As String)
            mvarContactPhone = Value
        End Set
    End Property
    Public Property ContactMobile() As String
        Get
            ContactMobile = mvarContactMobile
        End Get
        Set(ByVal Value As String)
            mvarContactMobile = Value
        End Set
    End Property
    Public Property ContactEmail() As String
        Get
            ContactEmail = mvarContactEmail
        End Get
        Set(ByVal Value As String)
            mvarContactEmail = Value
        End Set
    End Property
    Public Property ContactFax() As String
        Get
            ContactFax = mvarContactFax
        End Get
        Set(ByVal Value As String)
            mvarContactFax = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the entry operator, mapped to the "Operator" column; Pass and Reject refuse when the
    ''' supervisor they are given equals it.
    ''' </summary>
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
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
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthoTime = Value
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
    ''' <summary>
    ''' InsertUpdateRecord logs field changes only when this is 0, so a value loaded from an
    ''' authorised row suppresses the change history on update.
    ''' </summary>
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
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
    Public Property CorrectionOpr() As Integer
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOpr = Value
        End Set
    End Property
    Public Property CorrectionSpr() As Integer
        Get
            CorrectionSpr = mvarCorrectionSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSpr = Value
        End Set
    End Property
    ''' <summary>
    ''' RecordChanges passes this to every change-history entry, so set it before an Update-mode
    ''' save; nothing in this class loads it.
    ''' </summary>
    Public Property WorkingDate() As Object
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Object)
            mvarWorkingDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0 for numbers, "" for text and
    ''' Nothing for times, and throws if rsMain is Nothing or has no rows. GetRecord calls it only
    ''' after confirming at least one row, and InsertUpdateRecord calls it after the save so the
    ''' properties show what was written.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable

        Try

            'Assign Datatable
            rsTemp = rsMain

            ' IIf evaluates both branches and returns Object; with Option Strict Off the result is
            ' converted to the property's type on assignment, so a DBNull Code becomes 0.
            Code = IIf(IsDBNull(rsTemp.Rows(0).Item("Code")), 0, rsTemp.Rows(0).Item("Code"))
            Name = IIf(IsDBNull(rsTemp.Rows(0).Item("Name")), "", rsTemp.Rows(0).Item("Name"))
            Add1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add1")), "", rsTemp.Rows(0).Item("Add1"))
            Add2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add2")), "", rsTemp.Rows(0).Item("Add2"))
            Add3 = IIf(IsDBNull(rsTemp.Rows(0).Item("Add3")), "", rsTemp.Rows(0).Item("Add3"))
            ' City goes through the Integer property, so a DBNull column is stored in the String
            ' field as "0".
            City = IIf(IsDBNull(rsTemp.Rows(0).Item("City")), 0, rsTemp.Rows(0).Item("City"))
            ' A DBNull time is kept as Nothing, which FillRs later writes back as DBNull.
            FromTime = IIf(IsDBNull(rsTemp.Rows(0).Item("FromTime")), Nothing, rsTemp.Rows(0).Item("FromTime"))
            ToTime = IIf(IsDBNull(rsTemp.Rows(0).Item("ToTime")), Nothing, rsTemp.Rows(0).Item("ToTime"))
            PickUpCash = IIf(IsDBNull(rsTemp.Rows(0).Item("PickUpCash")), 0, rsTemp.Rows(0).Item("PickUpCash"))
            PickUpClg = IIf(IsDBNull(rsTemp.Rows(0).Item("PickUpClg")), 0, rsTemp.Rows(0).Item("PickUpClg"))
            PickUpTrf = IIf(IsDBNull(rsTemp.Rows(0).Item("PickUpTrf")), 0, rsTemp.Rows(0).Item("PickUpTrf"))
            ContactName = IIf(IsDBNull(rsTemp.Rows(0).Item("ContactName")), "", rsTemp.Rows(0).Item("ContactName"))
            ContactPhone = IIf(IsDBNull(rsTemp.Rows(0).Item("ContactPhone")), "", rsTemp.Rows(0).Item("ContactPhone"))
            ContactMobile = IIf(IsDBNull(rsTemp.Rows(0).Item("ContactMobile")), "", rsTemp.Rows(0).Item("ContactMobile"))
            ContactEmail = IIf(IsDBNull(rsTemp.Rows(0).Item("ContactEmail")), "", rsTemp.Rows(0).Item("ContactEmail"))
            ContactFax = IIf(IsDBNull(rsTemp.Rows(0).Item("ContactFax")), "", rsTemp.Rows(0).Item("ContactFax"))
            ' The "Operator" column feeds the OperatorId property, which Pass and Reject compare
            ' with the authoriser.
            OperatorId = IIf(IsDBNull(rsTemp.Rows(0).Item("Operator")), 0, rsTemp.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsTemp.Rows(0).Item("Supervisor")), 0, rsTemp.Rows(0).Item("Supervisor"))
            EntryNode = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryNode")), 0, rsTemp.Rows(0).Item("EntryNode"))
            EntryTime = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryTime")), Nothing, rsTemp.Rows(0).Item("EntryTime"))
            AuthoNode = IIf(IsDBNull(rsTemp.Rows(0).Item("AuthoNode")), 0, rsTemp.Rows(0).Item("AuthoNode"))
            AuthoTime = IIf(IsDBNull(rsTemp.Rows(0).Item("AuthoTime")), Nothing, rsTemp.Rows(0).Item("AuthoTime"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")), 0, rsTemp.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
            CorrectionOpr = IIf(IsDBNull(rsTemp.Rows(0).Item("CorrectionOpr")), 0, rsTemp.Rows(0).Item("CorrectionOpr"))
            CorrectionSpr = IIf(IsDBNull(rsTemp.Rows(0).Item("CorrectionSpr")), 0, rsTemp.Rows(0).Item("CorrectionSpr"))


            ' Clearing rsTemp drops only the local alias; rsMain still holds the same table and
            ' row. WorkingDate is not among the columns read above.
            rsTemp = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain and is the inverse of FillProperties, so it needs
    ''' rsMain to already hold at least one row. InsertUpdateRecord calls it after RecordChanges,
    ''' because that comparison must see the values the row held before they are overwritten here.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain

            ' Both IIf branches give the same value, so each numeric and text column simply
            ' receives the property; a Code of 0 is written as 0 and an empty Name as "".
            rsTemp.Rows(0).Item("Code") = IIf(Code = 0, 0, Code)
            rsTemp.Rows(0).Item("Name") = IIf(Name = "", "", Name)
            rsTemp.Rows(0).Item("Add1") = IIf(Add1 = "", "", Add1)
            rsTemp.Rows(0).Item("Add2") = IIf(Add2 = "", "", Add2)
            rsTemp.Rows(0).Item("Add3") = IIf(Add3 = "", "", Add3)
            rsTemp.Rows(0).Item("City") = IIf(City = 0, 0, City)
            ' A time is written only when IsDate accepts it; for example "09:30" is stored as is,
            ' while Nothing, DBNull or "abc" all become DBNull.
            rsTemp.Rows(0).Item("FromTime") = IIf(IsNothing(FromTime) OrElse IsDBNull(FromTime) OrElse Not IsDate(FromTime), DBNull.Value, FromTime)
            rsTemp.Rows(0).Item("ToTime") = IIf(IsNothing(ToTime) OrElse IsDBNull(ToTime) OrElse Not IsDate(ToTime), DBNull.Value, ToTime)
            rsTemp.Rows(0).Item("PickUpCash") = IIf(PickUpCash = 0, 0, PickUpCash)
            rsTemp.Rows(0).Item("PickUpClg") = IIf(PickUpClg = 0, 0, PickUpClg)
            rsTemp.Rows(0).Item("PickUpTrf") = IIf(PickUpTrf = 0, 0, PickUpTrf)
            rsTemp.Rows(0).Item("ContactName") = IIf(ContactName = "", "", ContactName)
            rsTemp.Rows(0).Item("ContactPhone") = IIf(ContactPhone = "", "", ContactPhone)
            rsTemp.Rows(0).Item("ContactMobile") = IIf(ContactMobile = "", "", ContactMobile)
            rsTemp.Rows(0).Item("ContactEmail") = IIf(ContactEmail = "", "", ContactEmail)
            rsTemp.Rows(0).Item("ContactFax") = IIf(ContactFax = "", "", ContactFax)
            rsTemp.Rows(0).Item("Operator") = IIf(OperatorId = 0, 0, OperatorId)
            rsTemp.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)
            rsTemp.Rows(0).Item("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
            rsTemp.Rows(0).Item("EntryTime") = IIf(IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse Not IsDate(EntryTime), DBNull.Value, EntryTime)
            rsTemp.Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
            rsTemp.Rows(0).Item("AuthoTime") = IIf(IsNothing(AuthoTime) OrElse IsDBNull(AuthoTime) OrElse Not IsDate(AuthoTime), DBNull.Value, AuthoTime)
            rsTemp.Rows(0).Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
            rsTemp.Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
            rsTemp.Rows(0).Item("CorrectionOpr") = IIf(CorrectionOpr = 0, 0, CorrectionOpr)
            ' WorkingDate has no column write here, so it is never saved with the row.
            rsTemp.Rows(0).Item("CorrectionSpr") = IIf(CorrectionSpr = 0, 0, CorrectionSpr)

            rsTemp = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Asks the data layer for the row with pCode and keeps the result in rsMain even when it is
    ''' empty or Nothing. Returns True and fills the properties from row 0 only when at least one
    ''' row came back; on False the properties keep their earlier values, which InsertUpdateRecord
    ''' relies on.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim mObj As dCMSPickupPointMst
        Try
            mObj = New dCMSPickupPointMst

            mObj = New dCMSPickupPointMst
            rsMain = mObj.GetRecord(pCode, Nothing)
            GetRecord = False
            ' An empty or missing result leaves GetRecord False without calling FillProperties,
            ' which would throw on a missing row 0.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            mObj = Nothing

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the table from the data layer's GetList unchanged and wraps any failure through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim mObj As dCMSPickupPointMst
        Dim dt As New DataTable
        Try
            mObj = New dCMSPickupPointMst
            dt = mObj.GetList
            Return dt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        Finally
            ' The return value has already been taken when Finally runs, so clearing the local dt
            ' does not affect what the caller receives.
            dt = Nothing
            mObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values through the data layer and returns that call's result. For
    ''' InsertUpdate, it fetches code 0 to get a table, adds a fresh row and fills it; for Update,
    ''' it overwrites the row already in rsMain, which must have come from an earlier GetRecord.
    ''' After the save, the properties are reloaded from row 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim mObj As New dCMSPickupPointMst
        Try
            mObj = New dCMSPickupPointMst
            ' Covers an InsertUpdate call with no loaded table, although the GetRecord(0) below
            ' replaces rsMain with whatever the data layer returns.
            If UpdateMode = DataUpdateEnum.InsertUpdate AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.InsertUpdate Then
                ' Row 0 is what FillRs fills, so the added row becomes the saved row only when the
                ' code-0 lookup returns no rows; in that case FillProperties also does not run, so
                ' the caller's property values survive to be written.
                GetRecord(0)
                Dim dr As DataRow
                ' If the code-0 lookup returned Nothing, NewRow throws here and the error is
                ' wrapped through LANVOVEXError.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' History is recorded only for updates of unauthorised rows, and it runs before FillRs
            ' so the row still holds the old values to compare against.
            If UpdateMode = DataUpdateEnum.Update AndAlso Authorised = 0 Then
                RecordChanges(UpdateMode)
            End If
            FillRs()
            ' The data layer saves the whole rsMain table, and its Boolean result becomes this
            ' method's result.
            InsertUpdateRecord = mObj.InsertUpdateRecord(rsMain)

            ' This re-reads row 0, so any column values changed by the save show up in the
            ' properties.
            FillProperties()

            mObj = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever the data layer's GetAutoNo yields, with no change, and wraps any failure.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim mObj As New dCMSPickupPointMst
        Try
            AutoNo = mObj.GetAutoNo
        Catch exp As Exception
            Throw LANVOVEXError(exp, "AutoNo", gModuleName)
        Finally
            mObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares each column of row 0 with its property and adds one change-history entry for every
    ''' difference, all under a single batch number. Returns True if at least one field differed, or
    ''' at once for InsertUpdate mode. It must run before FillRs, since afterwards the row and the
    ''' properties would always match.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Dim UpdateRNo As Integer
        Dim mObj As New bChangeHistory
        Dim bRunningNumbers As bRunningNumbers
        Dim strTableName As String
        Try
            RecordChanges = False
            ' InsertUpdateRecord calls this only in Update mode, so this early exit is reached
            ' only by a direct InsertUpdate call.
            If UpdateMode = DataUpdateEnum.InsertUpdate Then
                RecordChanges = True
                Exit Function
            End If

            If mObj Is Nothing Then mObj = New bChangeHistory
            bRunningNumbers = New bRunningNumbers
            ' One running number is drawn per call and shared by every entry below; it is drawn
            ' even when no field turns out to differ.
            UpdateRNo = bRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                strTableName = "CMSPickupPointMst"
                ' A DBNull column is treated as 0 (or "" for text) before comparing, so a null
                ' column and a property of 0 count as equal; for example, a stored Code of 12
                ' against a property of 15 produces one entry.
                If IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code")) <> Code Then
                    ' Each entry passes the table and field name, the old value, labelled old
                    ' text, the new value as a string, labelled new text, the record Code twice,
                    ' WorkingDate and mvarCorrectionOpr; a null old value is sent as "".
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "Code", _
                                    IIf(IsDBNull(.Rows(0).Item("Code")) = True, CStr(""), .Rows(0).Item("Code")), _
                                    "Old Residence Code:" & IIf(IsDBNull(.Rows(0).Item("Code")), CStr(""), .Rows(0).Item("Code")), _
                                    CStr(Code), "New Residence Code:" & Code, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' For example, a stored Name "North Gate" against a property "North Gate Rd" logs
                ' old "North Gate" with the text "Old Residence Name:North Gate" and new "North
                ' Gate Rd".
                If IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name")) <> Name Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "Name", _
                                    IIf(IsDBNull(.Rows(0).Item("Name")) = True, CStr(""), .Rows(0).Item("Name")), _
                                    "Old Residence Name:" & IIf(IsDBNull(.Rows(0).Item("Name")), CStr(""), .Rows(0).Item("Name")), _
                                    CStr(Name), "New Residence Name:" & Name, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Add1")), "", .Rows(0).Item("Add1")) <> Add1 Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "Add1", _
                                    IIf(IsDBNull(.Rows(0).Item("Add1")) = True, CStr(""), .Rows(0).Item("Add1")), _
                                    "Old Residence Add1:" & IIf(IsDBNull(.Rows(0).Item("Add1")), CStr(""), .Rows(0).Item("Add1")), _
                                    CStr(Add1), "New Residence Add1:" & Add1, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Add2")), "", .Rows(0).Item("Add2")) <> Add2 Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "Add2", _
                                    IIf(IsDBNull(.Rows(0).Item("Add2")) = True, CStr(""), .Rows(0).Item("Add2")), _
                                    "Old Residence Add2:" & IIf(IsDBNull(.Rows(0).Item("Add2")), CStr(""), .Rows(0).Item("Add2")), _
                                    CStr(Add2), "New Residence Add2:" & Add2, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Add3")), "", .Rows(0).Item("Add3")) <> Add3 Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "Add3", _
                                    IIf(IsDBNull(.Rows(0).Item("Add3")) = True, CStr(""), .Rows(0).Item("Add3")), _
                                    "Old Residence Add3:" & IIf(IsDBNull(.Rows(0).Item("Add3")), CStr(""), .Rows(0).Item("Add3")), _
                                    CStr(Add3), "New Residence Add3:" & Add3, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("City")), 0, .Rows(0).Item("City")) <> City Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "City", _
                                    IIf(IsDBNull(.Rows(0).Item("City")) = True, CStr(""), .Rows(0).Item("City")), _
                                    "Old Residence City:" & IIf(IsDBNull(.Rows(0).Item("City")), CStr(""), .Rows(0).Item("City")), _
                                    CStr(City), "New Residence City:" & City, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' Time columns map DBNull to Nothing before the late-bound comparison with the
                ' property, and a null old time is logged as "".
                If IIf(IsDBNull(.Rows(0).Item("FromTime")), Nothing, .Rows(0).Item("FromTime")) <> FromTime Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "FromTime", _
                                    IIf(IsDBNull(.Rows(0).Item("FromTime")) = True, CStr(""), .Rows(0).Item("FromTime")), _
                                    "Old Residence FromTime:" & IIf(IsDBNull(.Rows(0).Item("FromTime")), CStr(""), .Rows(0).Item("FromTime")), _
                                    CStr(FromTime), "New Residence FromTime:" & FromTime, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ToTime")), Nothing, .Rows(0).Item("ToTime")) <> ToTime Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "ToTime", _
                                    IIf(IsDBNull(.Rows(0).Item("ToTime")) = True, CStr(""), .Rows(0).Item("ToTime")), _
                                    "Old Residence ToTime:" & IIf(IsDBNull(.Rows(0).Item("ToTime")), CStr(""), .Rows(0).Item("ToTime")), _
                                    CStr(ToTime), "New Residence ToTime:" & ToTime, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("PickUpCash")), 0, .Rows(0).Item("PickUpCash")) <> PickUpCash Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "PickUpCash", _
                                    IIf(IsDBNull(.Rows(0).Item("PickUpCash")) = True, CStr(""), .Rows(0).Item("PickUpCash")), _
                                    "Old Residence PickUpCash:" & IIf(IsDBNull(.Rows(0).Item("PickUpCash")), CStr(""), .Rows(0).Item("PickUpCash")), _
                                    CStr(PickUpCash), "New Residence PickUpCash:" & PickUpCash, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("PickUpClg")), 0, .Rows(0).Item("PickUpClg")) <> PickUpClg Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "PickUpClg", _
                                    IIf(IsDBNull(.Rows(0).Item("PickUpClg")) = True, CStr(""), .Rows(0).Item("PickUpClg")), _
                                    "Old Residence PickUpClg:" & IIf(IsDBNull(.Rows(0).Item("PickUpClg")), CStr(""), .Rows(0).Item("PickUpClg")), _
                                    CStr(PickUpClg), "New Residence PickUpClg:" & PickUpClg, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("PickUpTrf")), 0, .Rows(0).Item("PickUpTrf")) <> PickUpTrf Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "PickUpTrf", _
                                    IIf(IsDBNull(.Rows(0).Item("PickUpTrf")) = True, CStr(""), .Rows(0).Item("PickUpTrf")), _
                                    "Old Residence PickUpTrf:" & IIf(IsDBNull(.Rows(0).Item("PickUpTrf")), CStr(""), .Rows(0).Item("PickUpTrf")), _
                                    CStr(PickUpTrf), "New Residence PickUpTrf:" & PickUpTrf, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ContactName")), "", .Rows(0).Item("ContactName")) <> ContactName Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "ContactName", _
                                    IIf(IsDBNull(.Rows(0).Item("ContactName")) = True, CStr(""), .Rows(0).Item("ContactName")), _
                                    "Old Residence ContactName:" & IIf(IsDBNull(.Rows(0).Item("ContactName")), CStr(""), .Rows(0).Item("ContactName")), _
                                    CStr(ContactName), "New Residence ContactName:" & ContactName, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ContactPhone")), "", .Rows(0).Item("ContactPhone")) <> ContactPhone Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "ContactPhone", _
                                    IIf(IsDBNull(.Rows(0).Item("ContactPhone")) = True, CStr(""), .Rows(0).Item("ContactPhone")), _
                                    "Old Residence ContactPhone:" & IIf(IsDBNull(.Rows(0).Item("ContactPhone")), CStr(""), .Rows(0).Item("ContactPhone")), _
                                    CStr(ContactPhone), "New Residence ContactPhone:" & ContactPhone, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ContactMobile")), "", .Rows(0).Item("ContactMobile")) <> ContactMobile Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "ContactMobile", _
                                    IIf(IsDBNull(.Rows(0).Item("ContactMobile")) = True, CStr(""), .Rows(0).Item("ContactMobile")), _
                                    "Old Residence ContactMobile:" & IIf(IsDBNull(.Rows(0).Item("ContactMobile")), CStr(""), .Rows(0).Item("ContactMobile")), _
                                    CStr(ContactMobile), "New Residence ContactMobile:" & ContactMobile, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ContactEmail")), "", .Rows(0).Item("ContactEmail")) <> ContactEmail Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "ContactEmail", _
                                    IIf(IsDBNull(.Rows(0).Item("ContactEmail")) = True, CStr(""), .Rows(0).Item("ContactEmail")), _
                                    "Old Residence ContactEmail:" & IIf(IsDBNull(.Rows(0).Item("ContactEmail")), CStr(""), .Rows(0).Item("ContactEmail")), _
                                    CStr(ContactEmail), "New Residence ContactEmail:" & ContactEmail, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' This is the last field compared; changes to Operator, Supervisor, the node and
                ' time stamp columns, Authorised, Status and the correction columns produce no
                ' history entries.
                If IIf(IsDBNull(.Rows(0).Item("ContactFax")), "", .Rows(0).Item("ContactFax")) <> ContactFax Then
                    Call mObj.AddChanges(0, UpdateRNo, strTableName, "ContactFax", _
                                    IIf(IsDBNull(.Rows(0).Item("ContactFax")) = True, CStr(""), .Rows(0).Item("ContactFax")), _
                                    "Old Residence ContactFax:" & IIf(IsDBNull(.Rows(0).Item("ContactFax")), CStr(""), .Rows(0).Item("ContactFax")), _
                                    CStr(ContactFax), "New Residence ContactFax:" & ContactFax, Code, 0, WorkingDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "RecordChanges", gModuleName)
        Finally
            bRunningNumbers = Nothing
            mObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch code and supervisor (0 when omitted) to the data layer and returns its
    ''' table unchanged.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim mObj As dCMSPickupPointMst
        Dim dt As New DataTable
        Try
            mObj = New dCMSPickupPointMst
            dt = mObj.GetListAuthorised(pBranchCode, pSpr)
            Return dt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListAuthorised", gModuleName)
        Finally
            dt = Nothing
            mObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises the record whose code is pAgent by stamping the authorisation columns into rsMain
    ''' and saving it directly through the data layer, so neither FillRs nor change history is
    ''' involved. It returns True only on a successful save; every refusal leaves it False and sets
    ''' strError instead of throwing.
    ''' </summary>
    Public Function Pass(ByVal pAgent As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pCorr As Integer) As Boolean
        Dim mObj As New dChangeHistory
        Dim mChobj As New dCMSPickupPointMst
        Try

            ' GetRecord also loads the OperatorId and CorrectionOpr properties from this same row,
            ' and the checks below rely on them.
            If GetRecord(pAgent) Then
                ' Columns changed before a refusal stay changed in rsMain in memory but are not
                ' saved by this method.
                rsMain.Rows(0).Item("Supervisor") = pSpr
                ' A nonzero CorrectionOpr on the row means the authoriser is checked against that
                ' operator and stamped into CorrectionSpr; otherwise it is checked against the
                ' entry operator.
                If rsMain.Rows(0).Item("CorrectionOpr") <> 0 Then
                    rsMain.Rows(0).Item("CorrectionSpr") = pSpr
                    ' This compares pSpr, just written to the row, with the correction operator
                    ' loaded from it; for example, CorrectionOpr 7 and pSpr 7 refuse the pass.
                    If rsMain.Rows(0).Item("CorrectionSpr") = CorrectionOpr Then
                        strError = "Correction Operator and Authoriser can not be same|"
                        Exit Function
                    End If
                Else
                    ' Here the supervisor just written, pSpr, is compared with the entry operator,
                    ' and when they match the method exits before saving.
                    If rsMain.Rows(0).Item("Supervisor") = OperatorId Then
                        strError = "Entry Operator and Authoriser can not be same|"
                        Exit Function
                    End If
                End If
                ' Passing sets Authorised to 1, records the time and terminal, and sets Status to
                ' 0.
                rsMain.Rows(0).Item("Authorised") = 1
                rsMain.Rows(0).Item("AuthoTime") = Now
                rsMain.Rows(0).Item("AuthoNode") = pTerminal
                rsMain.Rows(0).Item("Status") = 0
                ' The correction batch update runs before the record save, so it happens whatever
                ' the save returns.
                If pCorr <> 0 Then
                    mObj.UpdateCorrectionBatch(pCorr, 0, pSpr, "", False)
                End If
                ' This saves rsMain through the data layer instead of this class's
                ' InsertUpdateRecord, so the properties are not refreshed from the saved row.
                If mChobj.InsertUpdateRecord(rsMain) Then
                    Pass = True
                Else
                    strError = "Error While Passing The Record|"
                End If
            Else
                strError = "Record Not Found|"
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rejects the record whose code is pAgent, with the same reload-stamp-save flow as Pass but
    ''' with Status 9 and only the entry-operator check. When pCorr is nonzero, it instead restores
    ''' the old field values from that correction batch and sets Status to 0. Messages come from the
    ''' common resource entries, each ending with "|".
    ''' </summary>
    Public Function Reject(ByVal pAgent As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pCorr As Integer) As Boolean
        Dim mObj As New dChangeHistory
        Dim mChobj As New dCMSPickupPointMst
        Try
            If GetRecord(pAgent) Then
                rsMain.Rows(0).Item("Supervisor") = pSpr
                ' Unlike Pass, Reject does not check CorrectionOpr, so only a match with the entry
                ' operator blocks it.
                If rsMain.Rows(0).Item("Supervisor") = OperatorId Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                End If
                rsMain.Rows(0).Item("Authorised") = 1
                rsMain.Rows(0).Item("AuthoTime") = Now
                rsMain.Rows(0).Item("AuthoNode") = pTerminal
                ' The row is marked authorised with Status 9 for a plain reject, and the
                ' correction branch below overrides that to 0.
                rsMain.Rows(0).Item("Status") = 9
                If pCorr <> 0 Then
                    rsMain.Rows(0).Item("Status") = 0
                    ' The authorisation columns are already set in rsMain at this point, so every
                    ' intermediate save made by ReverseOldAgentValues carries them too.
                    ReverseOldAgentValues(pCorr, 0, pAgent, pSpr)
                    mObj.UpdateCorrectionBatch(pCorr, 0, pSpr, "", False)
                End If
                ' This final save writes the row with the restored values and the authorisation
                ' stamps in place.
                If mChobj.InsertUpdateRecord(rsMain) Then
                    Reject = True
                Else
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") & "|"
                End If
            Else
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "Reject", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Copies the OldValue of each change-history row in the batch back into rsMain, treating
    ''' FieldCode as the zero-based column index of rsMain, and saves the table after each copied
    ''' value. It returns True unless an exception is thrown, and with no matching history rows it
    ''' changes nothing.
    ''' </summary>
    Private Function ReverseOldAgentValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pAcno As Integer, ByVal pSpr As Integer) As Boolean
        Dim mRow As DataRow
        Dim mObj As dChangeHistory
        Dim mChObj As New dCMSPickupPointMst
        Dim mCode As Short
        Dim mCnt As Short
        Dim dt As DataTable
        Try
            ReverseOldAgentValues = True
            mObj = New dChangeHistory
            ' The change-history table code for this table is looked up so that the list below
            ' contains only entries for pickup points.
            mCode = mObj.GetTableCode("CMSPickupPointMst")
            ' Reject passes 0 as the branch and the pickup point code as pAcno, so only history
            ' rows for this record in this batch should come back.
            dt = mObj.GetListByBatchId(pBatchNo, pBranchId, pAcno, Nothing, mCode, "")
            If dt.Rows.Count > 0 Then

                For Each mRow In dt.Rows
                    ' The loop runs over every column index of rsMain as a Short and stops at the
                    ' one equal to FieldCode; a FieldCode outside that range matches no column and
                    ' is skipped.
                    For mCnt = 0 To CShort(rsMain.Columns.Count - 1)
                        ' With Option Strict Off, FieldCode is converted for the comparison, so a
                        ' FieldCode of 1 writes OldValue into column index 1.
                        If mCnt = mRow.Item("FieldCode") Then
                            rsMain.Rows(0).Item(mCnt) = mRow.Item("OldValue")
                            ' The save runs once per restored field, so a batch with three
                            ' matching entries saves the row three times.
                            mChObj.InsertUpdateRecord(rsMain)
                        End If
                    Next
                Next
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "ReverseOldAgentValues", gModuleName)
        Finally
            mObj = Nothing
            dt = Nothing
        End Try
    End Function
End Class
