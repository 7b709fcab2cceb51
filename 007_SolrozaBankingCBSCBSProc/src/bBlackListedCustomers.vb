' Business object for one blacklist entry. It loads a row through dBlackListedCustomers into the
' private table rsMain and copies the columns into properties with FillProperties. On save, FillRs
' copies the properties back before the table goes to the data layer. An update first runs
' RecordChanges, which compares the still-unchanged row with the edited properties and passes each
' difference to bChangeHistory under one batch number, unless blnPass asks to skip that once. The
' two PassReject methods load an entry, set authorisation or unmark fields, save through
' InsertUpdateRecord, and on a pass set the IsBlackListed column of the linked customer row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Holds one entry at a time. Every loader replaces rsMain, and the properties reflect its first
''' row only after a load that found a row.
''' </summary>
Public Class bBlackListedCustomers
	Inherits BusinessCommon
	
	''' <summary>
	''' Passed to LANVOVEXError together with the method name whenever an error is rethrown.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBlackListedCustomers"
	
	''' <summary>
	''' Backing fields for the properties. FillProperties fills them from the loaded row, turning
	''' NULL into 0 for numbers and "" for strings, and FillRs reverses that. A stored NULL
	''' therefore survives a load and save, but a real 0 or empty string is saved as NULL.
	''' </summary>
	Private mvarAutoId As Integer 'local copy
	Private mvarInstructingAuthority As Integer 'local copy
	Private mvarFirstName As String 'local copy
	Private mvarMiddleName As String 'local copy
	Private mvarLastName As String 'local copy
	Private mvarResAddress1 As String 'local copy
	Private mvarResAddress2 As String 'local copy
	Private mvarResAddress3 As String 'local copy
	Private mvarResCity As String 'local copy
	Private mvarLicenceNo As String 'local copy
	Private mvarPassportNumber As String 'local copy
	Private mvarPAN As String 'local copy
	Private mvarOperator As Integer 'local copy
	Private mvarSupervisor As Integer 'local copy
	Private mvarAuthorised As Short 'local copy
	Private mvarStatus As Short
	Private mvarEntryDate As Date
	Private mvarCustomerNumber As Integer 'local copy
	Private mvarRemarks As String 'local copy
	Private mvarBlackListedDate As Date
	Private mvarName As String 'local copy
	Private mvarRegistrationNo As String 'local copy
	Private mvarCustomerType As String
	Private mvarTazkiraNo As String
	Private mvarXMLDataId As Long
	Private mvarPhone1 As String
	Private mvarPhone2 As String
	Private mvarName4 As String
	Private mvarNationality As String
	Private mvarBirthDate As Date
	Private mvarBirthPlace As String
	Private mvarQuality As String
	Private mvarPassportIssuePlace As String
	Private mvarPassportIssueDate As Date
	Private mvarDesignation As String
	''' <summary>
	''' Object rather than Date so it can hold Nothing, which the reject branch of
	''' PassRejectUnMarkEntry assigns. Whatever GetDateFromDB returns is kept without conversion.
	''' </summary>
	Private mvarUnMarkDate As Object 'local copy
	Private mvarUnMarkRemarks As String 'local copy
	Private mvarUnMarkOpr As Integer 'local copy
	Private mvarUnMarkSpr As Integer 'local copy
	Private mvarUnMarkAuthoDate As Object 'local copy
	
	''' <summary>
	''' One-shot flag. PassRejectForEntry sets it so the next Update save skips RecordChanges, and
	''' InsertUpdateRecord clears it on every Update.
	''' </summary>
	Private blnPass As Boolean
	''' <summary>
	''' Running number drawn from bRunningNumbers at the start of each RecordChanges call. Every
	''' difference found in that call shares it.
	''' </summary>
	Private iBatchID As Integer
	''' <summary>
	''' Set to True by RecordChanges whenever a compared column differs.
	''' </summary>
	Private bDataChanged As Boolean
	''' <summary>
	''' Set by the caller and passed unchanged into every ADDChangeHistory, UpdateChangeHistory and
	''' AddChanges call made here.
	''' </summary>
	Public CorrectedNode As Integer
	''' <summary>
	''' Table returned by the last load. FillProperties, FillRs and RecordChanges all work on its
	''' first row only, so it must hold at least one row before a save.
	''' </summary>
	Private rsMain As DataTable
	
	''' <summary>
	''' The properties are plain get/set wrappers over the mvar fields. Conversion to and from
	''' database values happens only in FillProperties and FillRs.
	''' </summary>
	Public Property AutoId() As Integer
		Get
			AutoId = mvarAutoId
		End Get
		Set(ByVal Value As Integer)
			mvarAutoId = Value
		End Set
	End Property
	
	Public Property InstructingAuthority() As Integer
		Get
			InstructingAuthority = mvarInstructingAuthority
		End Get
		Set(ByVal Value As Integer)
			mvarInstructingAuthority = Value
		End Set
	End Property
	
	Public Property FirstName() As String
		Get
			FirstName = mvarFirstName
		End Get
		Set(ByVal Value As String)
			mvarFirstName = Value
		End Set
	End Property
	
	Public Property MiddleName() As String
		Get
			MiddleName = mvarMiddleName
		End Get
		Set(ByVal Value As String)
			mvarMiddleName = Value
		End Set
	End Property
	
	Public Property LastName() As String
		Get
			LastName = mvarLastName
		End Get
		Set(ByVal Value As String)
			mvarLastName = Value
		End Set
	End Property
	
	Public Property ResAddress1() As String
		Get
			ResAddress1 = mvarResAddress1
		End Get
		Set(ByVal Value As String)
			mvarResAddress1 = Value
		End Set
	End Property
	
	Public Property ResAddress2() As String
		Get
			ResAddress2 = mvarResAddress2
		End Get
		Set(ByVal Value As String)
			mvarResAddress2 = Value
		End Set
	End Property
	
	Public Property ResAddress3() As String
		Get
			ResAddress3 = mvarResAddress3
		End Get
		Set(ByVal Value As String)
			mvarResAddress3 = Value
		End Set
	End Property
	
	Public Property ResCity() As String
		Get
			ResCity = mvarResCity
		End Get
		Set(ByVal Value As String)
			mvarResCity = Value
		End Set
	End Property
	
	Public Property LicenceNo() As String
		Get
			LicenceNo = mvarLicenceNo
		End Get
		Set(ByVal Value As String)
			mvarLicenceNo = Value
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
	
	Public Property PAN() As String
		Get
			PAN = mvarPAN
		End Get
		Set(ByVal Value As String)
			mvarPAN = Value
		End Set
	End Property
	
	''' <summary>
	''' Carries the Operator column. FillProperties, FillRs and ADDChangeHistory use it under that
	''' column name.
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
	
	Public Property Status() As Short
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Short)
			mvarStatus = Value
		End Set
	End Property
	
	Public Property EntryDate() As Date
		Get
			EntryDate = mvarEntryDate
		End Get
		Set(ByVal Value As Date)
			mvarEntryDate = Value
		End Set
	End Property
	Public Property BlackListedDate() As Date
		Get
			BlackListedDate = mvarBlackListedDate
		End Get
		Set(ByVal Value As Date)
			mvarBlackListedDate = Value
		End Set
	End Property
	
	Public Property CustomerNumber() As Integer
		Get
			CustomerNumber = mvarCustomerNumber
		End Get
		Set(ByVal Value As Integer)
			mvarCustomerNumber = Value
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
	
	Public Property Name() As String
		Get
			Name = mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	
	Public Property RegistrationNo() As String
		Get
			RegistrationNo = mvarRegistrationNo
		End Get
		Set(ByVal Value As String)
			mvarRegistrationNo = Value
		End Set
	End Property
	
	Public Property CustomerType() As Integer
		Get
			CustomerType = mvarCustomerType
		End Get
		Set(ByVal Value As Integer)
			mvarCustomerType = Value
		End Set
	End Property
	
	Public Property TazkiraNo() As String
		Get
			TazkiraNo = mvarTazkiraNo
		End Get
		Set(ByVal Value As String)
			mvarTazkiraNo = Value
		End Set
	End Property
	
    Public Property XMLDataId() As Long
		Get
			XMLDataId = mvarXMLDataId
		End Get
		Set(ByVal Value As Long)
			mvarXMLDataId = Value
		End Set
	End Property
    Public Property Phone1() As String

        Get
            Phone1 = mvarPhone1
        End Get
        Set(ByVal value As String)
            mvarPhone1 = value
        End Set
    End Property
    Public Property Phone2() As String

        Get
            Phone2 = mvarPhone2
        End Get
        Set(ByVal value As String)
            mvarPhone2 = value
        End Set
    End Property
    Public Property Name4() As String

        Get
            Name4 = mvarName4
        End Get
        Set(ByVal value As String)
            mvarName4 = value
        End Set
    End Property
    Public Property Nationality() As String

        Get
            Nationality = mvarNationality
        End Get
        Set(ByVal value As String)
            mvarNationality = value
        End Set
    End Property
    Public Property BirthDate() As Date

        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal value As Date)
            mvarBirthDate = value
        End Set
    End Property
    Public Property BirthPlace() As String

        Get
            BirthPlace = mvarBirthPlace
        End Get
        Set(ByVal value As String)
            mvarBirthPlace = value
        End Set
    End Property
    Public Property Quality() As String

        Get
            Quality = mvarQuality
        End Get
        Set(ByVal value As String)
            mvarQuality = value
        End Set
    End Property
    Public Property PassportIssuePlace() As String

        Get
            PassportIssuePlace = mvarPassportIssuePlace
        End Get
        Set(ByVal value As String)
            mvarPassportIssuePlace = value
        End Set
    End Property
    Public Property PassportIssueDate() As Date

        Get
            PassportIssueDate = mvarPassportIssueDate
        End Get
        Set(ByVal value As Date)
            mvarPassportIssueDate = value
        End Set
    End Property
    Public Property Designation() As String

        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal value As String)
            mvarDesignation = value
        End Set
    End Property
    Public Property UnMarkDate() As Object
		Get
			UnMarkDate = mvarUnMarkDate
		End Get
		Set(ByVal Value As Object)
			mvarUnMarkDate = Value
		End Set
	End Property
	
	Public Property UnMarkRemarks() As String
		Get
			UnMarkRemarks = mvarUnMarkRemarks
		End Get
		Set(ByVal Value As String)
			mvarUnMarkRemarks = Value
		End Set
	End Property
	
	Public Property UnMarkOpr() As Integer
		Get
			UnMarkOpr = mvarUnMarkOpr
		End Get
		Set(ByVal Value As Integer)
			mvarUnMarkOpr = Value
		End Set
	End Property
	
	Public Property UnMarkSpr() As Integer
		Get
			UnMarkSpr = mvarUnMarkSpr
		End Get
		Set(ByVal Value As Integer)
			mvarUnMarkSpr = Value
		End Set
	End Property
	
	Public Property UnMarkAuthoDate() As Object
		Get
			UnMarkAuthoDate = mvarUnMarkAuthoDate
		End Get
		Set(ByVal Value As Object)
			mvarUnMarkAuthoDate = Value
		End Set
	End Property
	
	''' <summary>
	''' Copies Rows(0) of rsMain into the properties, so a row must exist; both loaders call it only
	''' when Rows.Count is not zero. IIf evaluates both branches, which is harmless because reading
	''' a DBNull item does not throw. With Option Strict Off, the chosen value is converted to the
	''' property type at run time. Date columns go through GetDateFromDB instead of the IIf pattern.
	''' </summary>
	Private Sub FillProperties()
		With rsMain
            AutoId = IIf(IsDBNull(.Rows(0).Item("AutoId")), 0, .Rows(0).Item("AutoId"))
            InstructingAuthority = IIf(IsDBNull(.Rows(0).Item("InstructingAuthority")), 0, .Rows(0).Item("InstructingAuthority"))
            FirstName = IIf(IsDBNull(.Rows(0).Item("FirstName")), "", .Rows(0).Item("FirstName"))
            MiddleName = IIf(IsDBNull(.Rows(0).Item("MiddleName")), "", .Rows(0).Item("MiddleName"))
            LastName = IIf(IsDBNull(.Rows(0).Item("LastName")), "", .Rows(0).Item("LastName"))
            ResAddress1 = IIf(IsDBNull(.Rows(0).Item("ResAddress1")), "", .Rows(0).Item("ResAddress1"))
            ResAddress2 = IIf(IsDBNull(.Rows(0).Item("ResAddress2")), "", .Rows(0).Item("ResAddress2"))
            ResAddress3 = IIf(IsDBNull(.Rows(0).Item("ResAddress3")), "", .Rows(0).Item("ResAddress3"))
            ResCity = IIf(IsDBNull(.Rows(0).Item("ResCity")), "", .Rows(0).Item("ResCity"))
            LicenceNo = IIf(IsDBNull(.Rows(0).Item("LicenceNo")), "", .Rows(0).Item("LicenceNo"))
            PassportNumber = IIf(IsDBNull(.Rows(0).Item("PassportNumber")), "", .Rows(0).Item("PassportNumber"))
            PAN = IIf(IsDBNull(.Rows(0).Item("PAN")), "", .Rows(0).Item("PAN"))
            Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            EntryDate = GetDateFromDB(.Rows(0).Item("EntryDate"))
            CustomerNumber = IIf(IsDBNull(.Rows(0).Item("CustomerNumber")), 0, .Rows(0).Item("CustomerNumber"))
            Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
            BlackListedDate = GetDateFromDB(.Rows(0).Item("BlackListedDate"))
            Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
            RegistrationNo = IIf(IsDBNull(.Rows(0).Item("RegistrationNo")), "", .Rows(0).Item("RegistrationNo"))
            CustomerType = IIf(IsDBNull(.Rows(0).Item("CustomerType")), 0, .Rows(0).Item("CustomerType"))
            TazkiraNo = IIf(IsDBNull(.Rows(0).Item("TazkiraNo")), "", .Rows(0).Item("TazkiraNo"))
            XMLDataId = IIf(IsDBNull(.Rows(0).Item("XMLDataId")), 0, .Rows(0).Item("XMLDataId"))
            Phone1 = IIf(IsDBNull(.Rows(0).Item("Phone1")), "", .Rows(0).Item("Phone1"))
            Phone2 = IIf(IsDBNull(.Rows(0).Item("Phone2")), "", .Rows(0).Item("Phone2"))
            Name4 = IIf(IsDBNull(.Rows(0).Item("Name4")), "", .Rows(0).Item("Name4"))
            Nationality = IIf(IsDBNull(.Rows(0).Item("Nationality")), "", .Rows(0).Item("Nationality"))
            BirthDate = GetDateFromDB(.Rows(0).Item("BirthDate"))
            BirthPlace = IIf(IsDBNull(.Rows(0).Item("BirthPlace")), "", .Rows(0).Item("BirthPlace"))
            Quality = IIf(IsDBNull(.Rows(0).Item("Quality")), "", .Rows(0).Item("Quality"))
            PassportIssuePlace = IIf(IsDBNull(.Rows(0).Item("PassportIssuePlace")), "", .Rows(0).Item("PassportIssuePlace"))
            PassportIssueDate = GetDateFromDB(.Rows(0).Item("PassportIssueDate"))
            ' Assigns the backing field directly rather than through the Designation property.
            ' Both routes end in mvarDesignation.
            mvarDesignation = IIf(IsDBNull(.Rows(0).Item("Designation")), "", .Rows(0).Item("Designation"))
            ' UnMarkDate and UnMarkAuthoDate are Object properties, so the value from
            ' GetDateFromDB is stored as returned.
            UnMarkDate = GetDateFromDB(.Rows(0).Item("UnMarkDate"))
            UnMarkRemarks = IIf(IsDBNull(.Rows(0).Item("UnMarkRemarks")), "", .Rows(0).Item("UnMarkRemarks"))
            UnMarkOpr = IIf(IsDBNull(.Rows(0).Item("UnMarkOpr")), 0, .Rows(0).Item("UnMarkOpr"))
            UnMarkSpr = IIf(IsDBNull(.Rows(0).Item("UnMarkSpr")), 0, .Rows(0).Item("UnMarkSpr"))
            UnMarkAuthoDate = GetDateFromDB(.Rows(0).Item("UnMarkAuthoDate"))
		End With
	End Sub
	
	''' <summary>
	''' Writes the properties back into Rows(0) of rsMain just before the data-layer save. Strings
	''' equal to "" and numbers equal to 0 become DBNull. For example, a blank MiddleName is saved
	''' as NULL, and CustomerNumber 0 leaves that column NULL. AutoId is not written, so the row
	''' keeps whatever key it already holds.
	''' </summary>
	Private Sub FillRs()
		With rsMain
            .Rows(0).Item("InstructingAuthority") = IIf(InstructingAuthority = 0, DBNull.Value, InstructingAuthority)
            .Rows(0).Item("FirstName") = IIf(FirstName = "", DBNull.Value, FirstName)
            .Rows(0).Item("MiddleName") = IIf(MiddleName = "", DBNull.Value, MiddleName)
            .Rows(0).Item("LastName") = IIf(LastName = "", DBNull.Value, LastName)
            .Rows(0).Item("ResAddress1") = IIf(ResAddress1 = "", DBNull.Value, ResAddress1)
            .Rows(0).Item("ResAddress2") = IIf(ResAddress2 = "", DBNull.Value, ResAddress2)
            .Rows(0).Item("ResAddress3") = IIf(ResAddress3 = "", DBNull.Value, ResAddress3)
            .Rows(0).Item("ResCity") = IIf(ResCity = "", DBNull.Value, ResCity)
            .Rows(0).Item("LicenceNo") = IIf(LicenceNo = "", DBNull.Value, LicenceNo)
            .Rows(0).Item("PassportNumber") = IIf(PassportNumber = "", DBNull.Value, PassportNumber)
            .Rows(0).Item("PAN") = IIf(PAN = "", DBNull.Value, PAN)
            .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ' Authorised and Status keep 0 as 0 instead of turning it into NULL, so these two
            ' columns are always written with a number.
            .Rows(0).Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
            .Rows(0).Item("Status") = Status
            ' Dates go through GetDateForDB, the counterpart of GetDateFromDB in FillProperties.
            .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
            .Rows(0).Item("BlackListedDate") = GetDateForDB(BlackListedDate)
            .Rows(0).Item("CustomerNumber") = IIf(CustomerNumber = 0, DBNull.Value, CustomerNumber)
            .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            .Rows(0).Item("RegistrationNo") = IIf(RegistrationNo = "", DBNull.Value, RegistrationNo)
            .Rows(0).Item("CustomerType") = IIf(CustomerType = 0, DBNull.Value, CustomerType)
            .Rows(0).Item("TazkiraNo") = IIf(TazkiraNo = "", DBNull.Value, TazkiraNo)
            .Rows(0).Item("XMLDataId") = IIf(XMLDataId = 0, DBNull.Value, XMLDataId)
            .Rows(0).Item("Phone1") = IIf(Phone1 = "", DBNull.Value, Phone1)
            .Rows(0).Item("Phone2") = IIf(Phone2 = "", DBNull.Value, Phone2)
            .Rows(0).Item("Name4") = IIf(Name4 = "", DBNull.Value, Name4)
            .Rows(0).Item("Nationality") = IIf(Nationality = "", DBNull.Value, Nationality)
            .Rows(0).Item("BirthDate") = GetDateForDB(BirthDate)
            .Rows(0).Item("BirthPlace") = IIf(BirthPlace = "", DBNull.Value, BirthPlace)
            .Rows(0).Item("Quality") = IIf(Quality = "", DBNull.Value, Quality)
            .Rows(0).Item("PassportIssuePlace") = IIf(PassportIssuePlace = "", DBNull.Value, PassportIssuePlace)
            .Rows(0).Item("PassportIssueDate") = GetDateForDB(PassportIssueDate)
            .Rows(0).Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)

            .Rows(0).Item("UnMarkDate") = GetDateForDB(UnMarkDate)
            .Rows(0).Item("UnMarkRemarks") = IIf(UnMarkRemarks = "", DBNull.Value, UnMarkRemarks)
            .Rows(0).Item("UnMarkOpr") = IIf(UnMarkOpr = 0, DBNull.Value, UnMarkOpr)
            .Rows(0).Item("UnMarkSpr") = IIf(UnMarkSpr = 0, DBNull.Value, UnMarkSpr)
            .Rows(0).Item("UnMarkAuthoDate") = GetDateForDB(UnMarkAuthoDate)
		End With
	End Sub
	
	''' <summary>
	''' Loads the entry whose AutoId is pAuto and returns True only when a row came back. When none
	''' is found, the result stays False and the properties keep their earlier values. rsMain still
	''' becomes the returned empty table, so callers check the result before saving, because the
	''' save path reads Rows(0).
	''' </summary>
	Public Function GetRecord(ByRef pAuto As Integer) As Boolean
        Dim rsTemp As dBlackListedCustomers

        Try
            rsTemp = New dBlackListedCustomers
            rsMain = rsTemp.GetRecord(pAuto, "")

            If rsMain.Rows.Count <> 0 Then

                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Only the local data-layer reference is dropped; rsMain keeps the returned table.
            rsTemp = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Same loading path as GetRecord(pAuto) but keyed by customer number. If the returned table
	''' holds several rows, only the first is copied into the properties, while the whole table
	''' stays in rsMain.
	''' </summary>
	Function GetRecordByCustNo(ByRef pCustNo As Integer) As Boolean
        Dim rsTemp As dBlackListedCustomers

        Try
            rsTemp = New dBlackListedCustomers
            rsMain = rsTemp.GetRecordByCustNo(pCustNo)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByCustNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Asks the data layer directly and touches neither rsMain nor the properties, so no entry
	''' needs to be loaded first.
	''' </summary>
	Function CheckBlackListed(ByVal pCustNo As Integer) As Boolean
        Dim rsTemp As dBlackListedCustomers

        Try
            rsTemp = New dBlackListedCustomers
            CheckBlackListed = rsTemp.CheckBlackListed(pCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckBlackListed", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Saves the current properties and returns the data layer's result. Order matters here.
	''' RecordChanges must see the row as loaded before FillRs overwrites it with the new values.
	''' FillProperties afterwards re-reads the row, so any values the data layer writes back into it
	''' reach the properties before an insert is logged with mvarAutoId.
	''' </summary>
	Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As dBlackListedCustomers
        Dim Rs As DataRow

        Try
            rsTemp = New dBlackListedCustomers

            ' With no table yet, as on a fresh object, the stored row for the current AutoId is
            ' loaded so that Rows(0) exists. The new empty DataTable is replaced by whatever
            ' GetRecord returns.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(AutoId)
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then

                ' Insert works on one fresh row. Any loaded row is discarded and a blank row
                ' added, so FillRs fills every column except AutoId from the properties.
                rsMain.Rows.Clear()
                Rs = rsMain.NewRow
                rsMain.Rows.Add(Rs)

            End If

            ' Only updates compare old and new values. blnPass lets a caller skip that comparison
            ' for one save. It is cleared here whether or not it was set, so the next update is
            ' compared again.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                If Not blnPass Then
                    RecordChanges()
                End If
                blnPass = False
            End If


            ' From here rsMain holds the new values, so a comparison after this point would find
            ' no differences.
            FillRs()
            InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)

            FillProperties()

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Only inserts write an ADDChangeHistory entry here, passing the operator for both
                ' operator arguments. Updates are logged by RecordChanges, or, when blnPass was
                ' set, by the caller, as PassRejectForEntry does with UpdateChangeHistory.
                ADDChangeHistory(9999, "BlackListedCustomers", "AutoId", CStr(mvarAutoId), "New AutoId " & CStr(mvarAutoId), mvarAutoId, 0, mvarOperator, mvarOperator, 1, CorrectedNode, mvarAutoId, 0, Nothing, Nothing, 0)
            End If

            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' Searches by name, identity documents and phone numbers without changing the loaded entry.
	''' There is no Try here, so data-layer errors reach the caller unwrapped by LANVOVEXError.
	''' </summary>
	Public Function GetRecord(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal LicenceNo As String, ByVal PassportNumber As String, ByVal PAN As String, Optional ByVal tazkiraNo As String = "", Optional ByVal strPhone As String = "", Optional ByVal strCellPhone As String = "", Optional ByVal strOffPhone As String = "") As DataTable
        Dim rsTemp As dBlackListedCustomers

        rsTemp = New dBlackListedCustomers
        ' Inside this method, FirstName, MiddleName, LastName, LicenceNo, PassportNumber and PAN
        ' are the parameters, which hide the properties of the same names. The search therefore
        ' never uses the loaded entry's values.
        GetRecord = rsTemp.GetRecord(FirstName, MiddleName, LastName, LicenceNo, PassportNumber, PAN, tazkiraNo, strPhone, strCellPhone, strOffPhone)

        rsTemp = Nothing
	End Function
    ''' <summary>
    ''' Counterpart of the name search for business entries, matching on name, registration number,
    ''' PAN and phones. It leaves rsMain alone, its Name parameter hides the Name property, and
    ''' data-layer errors reach the caller without LANVOVEXError wrapping.
    ''' </summary>
    Public Function GetRecordBusiness(ByVal Name As String, ByVal RegistrationNo As String, ByVal PAN As String, Optional ByVal strPhone As String = "", Optional ByVal strCellPhone As String = "", Optional ByVal strOffPhone As String = "") As DataTable
        Dim rsTemp As dBlackListedCustomers

        rsTemp = New dBlackListedCustomers
        GetRecordBusiness = rsTemp.GetRecordBusiness(Name, RegistrationNo, PAN, strPhone, strCellPhone, strOffPhone)

        rsTemp = Nothing
    End Function
    ''' <summary>
    ''' Returns the data layer's list for InstrId, with incDeleted and strCon passed through
    ''' unchanged. The loaded entry is not affected.
    ''' </summary>
    Public Function GetList(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "") As DataTable
        Dim rsTemp As dBlackListedCustomers

        Try
            rsTemp = New dBlackListedCustomers
            GetList = rsTemp.GetList(InstrId, incDeleted, strCon)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
	End Function
    ''' <summary>
    ''' Same forwarding pattern as GetList with the extra mIsForDirect flag. Nothing in this class
    ''' interprets these flags.
    ''' </summary>
    Public Function GetListAuthorisation(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "", Optional ByVal mIsForDirect As Boolean = False) As DataTable

        Dim rsTemp As dBlackListedCustomers
        Try
            rsTemp = New dBlackListedCustomers
            GetListAuthorisation = rsTemp.GetListAuthorisation(InstrId, incDeleted, strCon, mIsForDirect)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorisation", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Flags the linked customer through bCustomer.MarkBlackListed, using the CustomerNumber of the
	''' entry currently held. An entry must therefore be loaded, or CustomerNumber set, before
	''' calling. The boolean result comes straight from MarkBlackListed.
	''' </summary>
	Public Function UpdateCustomer() As Boolean
		
        Dim rsTemp As bCustomer
        Const gMethodName As String = "UpdateCustomer"

        Try
            rsTemp = New bCustomer
            ' The Marked value is set on the bCustomer object and also passed to MarkBlackListed,
            ' converted with CShort.
            rsTemp.IsBlackList = EnumClass.IsBlackListed.Marked
            UpdateCustomer = rsTemp.MarkBlackListed(CustomerNumber, CShort(EnumClass.IsBlackListed.Marked))
        Catch ex As Exception
            Throw LANVOVEXError(ex, gMethodName, gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects a new blacklist entry. A missing entry counts as success: the method
    ''' returns True without saving. Both outcomes set the supervisor and mark the entry authorised,
    ''' and a reject also sets Status to Deleted. Example: passing entry 15 with CustomerNumber 1020
    ''' saves the entry, sets IsBlackListed on customer 1020 to Marked, then logs the authorisation.
    ''' Rejecting it saves the entry as Deleted and logs, leaving the customer row untouched.
    ''' </summary>
    Public Function PassRejectForEntry(ByVal intPassReject As EnumClass.TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer) As Boolean
        Dim Rs As DataTable
        Dim rsCust As dCustomer
        PassRejectForEntry = False

        Try
            If Not GetRecord(lngAuto) Then
                PassRejectForEntry = True
                Exit Function
            End If

            Supervisor = iSpr
            ' Authorised is set on both outcomes; a reject is expressed through Status instead.
            Authorised = EnumClass.AuthorisedEnum.Authorised
            If intPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                Status = EnumClass.IsCustActive.Deleted
            End If

            ' Makes the save below skip RecordChanges, so no field-level history is written for
            ' the authorisation. The single UpdateChangeHistory call after the save records it
            ' instead.
            blnPass = True

            ' The entry save decides the rest. The customer flag and the history entry are written
            ' only when it returns True.
            PassRejectForEntry = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            If PassRejectForEntry Then
                ' Entries without a positive customer number have no customer row to flag, so only
                ' the entry itself changes.
                If CustomerNumber > 0 Then
                    If intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then

                        rsCust = New dCustomer
                        ' Loads the customer row by number and edits only IsBlackListed before
                        ' writing it back. The result of that save does not change this method's
                        ' return value.
                        Rs = rsCust.GetRecord(CustomerNumber, "")

                        If Rs IsNot Nothing Then
                            If Rs.Rows.Count > 0 Then
                                Rs.Rows(0).Item("IsBlackListed") = EnumClass.IsBlackListed.Marked
                                rsCust.InsertUpdateRecord(Rs)
                            End If
                        End If


                        rsCust = Nothing

                    End If
                End If
            End If

            If PassRejectForEntry Then
                ' Logs the authorisation with the supervisor and the Authorised value just saved.
                UpdateChangeHistory(9999, "BlackListedCustomers", mvarAutoId, iSpr, mvarAuthorised, CorrectedNode, mvarAutoId, Nothing, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForEntry", gModuleName)
        Finally
            ' Rs is assigned only on the pass branch. Disposing it here releases the customer
            ' table however the method leaves the Try.
            If Rs IsNot Nothing Then
                Rs.Clear()
                Rs.Dispose()
                Rs = Nothing
            End If
        End Try
    End Function
	
	''' <summary>
	''' Name lookup with an optional strFatherName, forwarded to the data layer with no Try, so its
	''' errors are not wrapped. The name parameters hide the properties of the same names.
	''' </summary>
	Public Function GetRecForName(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, Optional ByVal strFatherName As String = "") As DataTable
        Dim rsTemp As dBlackListedCustomers

        rsTemp = New dBlackListedCustomers
        GetRecForName = rsTemp.GetRecForName(FirstName, MiddleName, LastName, strFatherName)

		rsTemp = Nothing
	End Function
	
	''' <summary>
	''' Hands customer number, names, date, branch, operator, terminal and remarks straight to the
	''' data layer and returns its Integer result. It bypasses rsMain, FillRs and the change history
	''' that InsertUpdateRecord writes.
	''' </summary>
	Public Function InsertDataForBlackListCustomer(ByVal pCustNo As Integer, ByVal pFirstName As String, ByVal pMiddleName As String, ByVal pLastName As String, ByVal pTrnDate As Date, ByVal pBranchcode As Integer, ByVal pOpr As Integer, ByVal pTerminalid As Integer, Optional ByVal strBlackListedRemarks As String = "") As Integer
        Dim rsTemp As dBlackListedCustomers

        rsTemp = New dBlackListedCustomers
        Try
            InsertDataForBlackListCustomer = rsTemp.InsertDataForBlackListCustomer(pCustNo, pFirstName, pMiddleName, pLastName, pTrnDate, pBranchcode, pOpr, pTerminalid, strBlackListedRemarks)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertDataForBlackListCustomer", gModuleName)
        Finally
            rsTemp = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Authorises or rejects a request to lift a blacklist entry. As with PassRejectForEntry, a
    ''' missing entry returns True with nothing saved. Unlike it, blnPass is not set, so
    ''' RecordChanges logs each unmark field that changes, and no UpdateChangeHistory call follows.
    ''' A TransactionPassRejectEnum value other than Pass or Reject matches neither case, and the
    ''' entry is saved with its loaded values.
    ''' </summary>
    Public Function PassRejectUnMarkEntry(ByVal intPassReject As EnumClass.TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer, ByVal workingDate As Object) As Boolean
        Dim Rs As DataTable
        Dim rsCust As dCustomer
        PassRejectUnMarkEntry = False

        Try
            If Not GetRecord(lngAuto) Then
                PassRejectUnMarkEntry = True
                Exit Function
            End If
            Select Case intPassReject

                ' Reject clears every unmark field, so FillRs saves 0 and "" as NULL. Status is
                ' untouched, so the entry stays as it was before the request.
                Case EnumClass.TransactionPassRejectEnum.Reject
                    UnMarkSpr = 0
                    UnMarkOpr = 0
                    UnMarkRemarks = ""
                    UnMarkDate = Nothing
                    UnMarkAuthoDate = Nothing

                ' Pass records the supervisor and the caller's workingDate as authorisation date
                ' and sets Status to Deleted. UnMarkOpr, UnMarkRemarks and UnMarkDate keep the
                ' values already stored with the request.
                Case EnumClass.TransactionPassRejectEnum.Pass
                    UnMarkSpr = iSpr
                    UnMarkAuthoDate = workingDate
                    Status = EnumClass.IsCustActive.Deleted
            End Select


            PassRejectUnMarkEntry = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            If PassRejectUnMarkEntry Then
                If CustomerNumber > 0 Then
                    If intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then

                        rsCust = New dCustomer
                        Rs = rsCust.GetRecord(CustomerNumber, "")

                        If Rs IsNot Nothing Then
                            If Rs.Rows.Count > 0 Then
                                ' The customer row is set back to Active, the reverse of the
                                ' Marked value written by PassRejectForEntry.
                                Rs.Rows(0).Item("IsBlackListed") = EnumClass.IsBlackListed.Active
                                rsCust.InsertUpdateRecord(Rs)
                            End If
                        End If


                        rsCust = Nothing

                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForEntry", gModuleName)
        Finally
            ' Same cleanup as in PassRejectForEntry; Rs holds the customer table only after a
            ' pass.
            If Rs IsNot Nothing Then
                Rs.Clear()
                Rs.Dispose()
                Rs = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Compares Rows(0) of rsMain, which still holds the values as loaded, with the current
    ''' properties. Each difference goes to one bChangeHistory object under screen ID 9999, the
    ''' batch number in iBatchID and the value from FetchWorkingDate. Text columns are compared
    ''' after Trim, with the stored value read through ToString, so a stored NULL and an empty
    ''' property count as equal. AutoId, Operator, Supervisor, Authorised and EntryDate are not
    ''' compared, so edits to them leave no entry here.
    ''' </summary>
    Private Sub RecordChanges()
        Dim strOld As String
        Dim strNew As String
        Dim ObjChanges As bChangeHistory
        Dim varTranNo As Object
        Const iScrnID As Short = 9999

        Try

            ' Fetched once and reused as the transaction value for every change in this call.
            varTranNo = FetchWorkingDate(iScrnID)
            ' Drawn before any comparison, so each call consumes a batch number even when no
            ' column differs.
            iBatchID = (New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            ObjChanges = New bChangeHistory

            With rsMain

                ' Numeric columns are read through GetIntegerValue before the compare, and that
                ' stored value becomes the old text of the entry.
                If GetIntegerValue(.Rows(0).Item("InstructingAuthority")) <> InstructingAuthority Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "InstructingAuthority", CStr(GetIntegerValue(.Rows(0).Item("InstructingAuthority"))), "Old InstructingAuthority : " & GetIntegerValue(.Rows(0).Item("InstructingAuthority")), InstructingAuthority, "New InstructingAuthority: " & InstructingAuthority, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                ' Example: stored FirstName "Ahmad " and property "Ahmad" compare equal after
                ' Trim, so nothing is logged. Stored "Ahmad" against property "Ahmed" gives one
                ' entry with old "Ahmad" and new "Ahmed". Appending "" keeps Trim from failing
                ' when the property is Nothing.
                If (.Rows(0).Item("FirstName").ToString.Trim <> CStr(FirstName & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "FirstName", CStr(.Rows(0).Item("FirstName").ToString.Trim), "Old FirstName : " & .Rows(0).Item("FirstName").ToString.Trim, CStr(FirstName & "").Trim, "New FirstName: " & CStr(FirstName & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("MiddleName").ToString.Trim <> CStr(MiddleName & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "MiddleName", CStr(.Rows(0).Item("MiddleName").ToString.Trim), "Old MiddleName : " & .Rows(0).Item("MiddleName").ToString.Trim, CStr(MiddleName & "").Trim, "New MiddleName: " & CStr(MiddleName & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("LastName").ToString.Trim <> CStr(LastName & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "LastName", CStr(.Rows(0).Item("LastName").ToString.Trim), "Old LastName : " & .Rows(0).Item("LastName").ToString.Trim, CStr(LastName & "").Trim, "New LastName: " & CStr(LastName & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("ResAddress1").ToString.Trim <> CStr(ResAddress1 & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "ResAddress1", CStr(.Rows(0).Item("ResAddress1").ToString.Trim), "Old ResAddress1 : " & .Rows(0).Item("ResAddress1").ToString.Trim, CStr(ResAddress1 & "").Trim, "New ResAddress1: " & CStr(ResAddress1 & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("ResAddress2").ToString.Trim <> CStr(ResAddress2 & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "ResAddress2", CStr(.Rows(0).Item("ResAddress2").ToString.Trim), "Old ResAddress2 : " & .Rows(0).Item("ResAddress2").ToString.Trim, CStr(ResAddress2 & "").Trim, "New ResAddress2: " & CStr(ResAddress2 & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("ResAddress3").ToString.Trim <> CStr(ResAddress3 & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "ResAddress3", CStr(.Rows(0).Item("ResAddress3").ToString.Trim), "Old ResAddress3 : " & .Rows(0).Item("ResAddress3").ToString.Trim, CStr(ResAddress3 & "").Trim, "New ResAddress3: " & CStr(ResAddress3 & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("ResCity").ToString.Trim <> CStr(ResCity & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "ResCity", CStr(.Rows(0).Item("ResCity").ToString.Trim), "Old ResCity : " & .Rows(0).Item("ResCity").ToString.Trim, CStr(ResCity & "").Trim, "New ResCity: " & CStr(ResCity & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("LicenceNo").ToString.Trim <> CStr(LicenceNo & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "LicenceNo", CStr(.Rows(0).Item("LicenceNo").ToString.Trim), "Old LicenceNo : " & .Rows(0).Item("LicenceNo").ToString.Trim, CStr(LicenceNo & "").Trim, "New LicenceNo: " & CStr(LicenceNo & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("PassportNumber").ToString.Trim <> CStr(PassportNumber & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "PassportNumber", CStr(.Rows(0).Item("PassportNumber").ToString.Trim), "Old PassportNumber : " & .Rows(0).Item("PassportNumber").ToString.Trim, CStr(PassportNumber & "").Trim, "New PassportNumber: " & CStr(PassportNumber & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("PAN").ToString.Trim <> CStr(PAN & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "PAN", CStr(.Rows(0).Item("PAN").ToString.Trim), "Old PAN : " & .Rows(0).Item("PAN").ToString.Trim, CStr(PAN & "").Trim, "New PAN: " & CStr(PAN & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                ' Status is read with GetShortValue to match the Short property. Both sides are
                ' widened to Integer only for the logged text.
                If GetShortValue(.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Status", CStr(CInt(GetShortValue(.Rows(0).Item("Status")))), "Old Status : " & CStr(CInt(GetShortValue(.Rows(0).Item("Status")))), CStr(CInt(Status)), "New Status: " & CStr(CInt(Status)), AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                ' Dates are compared by AreOldDateNewDateDiffer, which also supplies the strOld
                ' and strNew texts written into the entry. Each later date check reuses those two
                ' variables.
                If AreOldDateNewDateDiffer(.Rows(0).Item("BlackListedDate"), BlackListedDate, strOld, strNew) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "BlackListedDate", strOld, "Old BlackListedDate : " & strOld, strNew, "New BlackListedDate : " & strNew, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(.Rows(0).Item("CustomerNumber")) <> CustomerNumber Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "CustomerNumber", CStr(GetIntegerValue(.Rows(0).Item("CustomerNumber"))), "Old CustomerNumber : " & GetIntegerValue(.Rows(0).Item("CustomerNumber")), CustomerNumber, "New CustomerNumber: " & CustomerNumber, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Remarks").ToString.Trim <> CStr(Remarks & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Remarks", CStr(.Rows(0).Item("Remarks").ToString.Trim), "Old Remarks : " & .Rows(0).Item("Remarks").ToString.Trim, CStr(Remarks & "").Trim, "New Remarks: " & CStr(Remarks & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Name").ToString.Trim <> CStr(Name & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Name", CStr(.Rows(0).Item("Name").ToString.Trim), "Old Name : " & .Rows(0).Item("Name").ToString.Trim, CStr(Name & "").Trim, "New Name: " & CStr(Name & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("RegistrationNo").ToString.Trim <> CStr(RegistrationNo & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "RegistrationNo", CStr(.Rows(0).Item("RegistrationNo").ToString.Trim), "Old RegistrationNo : " & .Rows(0).Item("RegistrationNo").ToString.Trim, CStr(RegistrationNo & "").Trim, "New RegistrationNo: " & CStr(RegistrationNo & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(.Rows(0).Item("CustomerType")) <> CustomerType Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "CustomerType", CStr(GetIntegerValue(.Rows(0).Item("CustomerType"))), "Old CustomerType : " & GetIntegerValue(.Rows(0).Item("CustomerType")), CustomerType, "New CustomerType: " & CustomerType, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("TazkiraNo").ToString.Trim <> CStr(TazkiraNo & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "TazkiraNo", CStr(.Rows(0).Item("TazkiraNo").ToString.Trim), "Old TazkiraNo : " & .Rows(0).Item("TazkiraNo").ToString.Trim, CStr(TazkiraNo & "").Trim, "New TazkiraNo: " & CStr(TazkiraNo & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(.Rows(0).Item("XMLDataId")) <> XMLDataId Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "XMLDataId", CStr(GetIntegerValue(.Rows(0).Item("XMLDataId"))), "Old XMLDataId : " & GetIntegerValue(.Rows(0).Item("XMLDataId")), XMLDataId, "New XMLDataId: " & XMLDataId, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Phone1").ToString.Trim <> CStr(Phone1 & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Phone1", CStr(.Rows(0).Item("Phone1").ToString.Trim), "Old Phone1 : " & .Rows(0).Item("Phone1").ToString.Trim, CStr(Phone1 & "").Trim, "New Phone1: " & CStr(Phone1 & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Phone2").ToString.Trim <> CStr(Phone2 & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Phone2", CStr(.Rows(0).Item("Phone2").ToString.Trim), "Old Phone2 : " & .Rows(0).Item("Phone2").ToString.Trim, CStr(Phone2 & "").Trim, "New Phone2: " & CStr(Phone2 & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Name4").ToString.Trim <> CStr(Name4 & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Name4", CStr(.Rows(0).Item("Name4").ToString.Trim), "Old Name4 : " & .Rows(0).Item("Name4").ToString.Trim, CStr(Name4 & "").Trim, "New Name4: " & CStr(Name4 & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Nationality").ToString.Trim <> CStr(Nationality & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Nationality", CStr(.Rows(0).Item("Nationality").ToString.Trim), "Old Nationality : " & .Rows(0).Item("Nationality").ToString.Trim, CStr(Nationality & "").Trim, "New Nationality: " & CStr(Nationality & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If AreOldDateNewDateDiffer(.Rows(0).Item("BirthDate"), BirthDate, strOld, strNew) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "BirthDate", strOld, "Old BirthDate : " & strOld, strNew, "New BirthDate : " & strNew, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("BirthPlace").ToString.Trim <> CStr(BirthPlace & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "BirthPlace", CStr(.Rows(0).Item("BirthPlace").ToString.Trim), "Old BirthPlace : " & .Rows(0).Item("BirthPlace").ToString.Trim, CStr(BirthPlace & "").Trim, "New BirthPlace: " & CStr(BirthPlace & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Quality").ToString.Trim <> CStr(Quality & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Quality", CStr(.Rows(0).Item("Quality").ToString.Trim), "Old Quality : " & .Rows(0).Item("Quality").ToString.Trim, CStr(Quality & "").Trim, "New Quality: " & CStr(Quality & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("PassportIssuePlace").ToString.Trim <> CStr(PassportIssuePlace & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "PassportIssuePlace", CStr(.Rows(0).Item("PassportIssuePlace").ToString.Trim), "Old PassportIssuePlace : " & .Rows(0).Item("PassportIssuePlace").ToString.Trim, CStr(PassportIssuePlace & "").Trim, "New PassportIssuePlace: " & CStr(PassportIssuePlace & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If AreOldDateNewDateDiffer(.Rows(0).Item("PassportIssueDate"), PassportIssueDate, strOld, strNew) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "PassportIssueDate", strOld, "Old PassportIssueDate : " & strOld, strNew, "New PassportIssueDate : " & strNew, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("Designation").ToString.Trim <> CStr(Designation & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "Designation", CStr(.Rows(0).Item("Designation").ToString.Trim), "Old Designation : " & .Rows(0).Item("Designation").ToString.Trim, CStr(Designation & "").Trim, "New Designation: " & CStr(Designation & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                ' UnMarkDate and UnMarkAuthoDate are Object values, so the Nothing set by the
                ' reject branch of PassRejectUnMarkEntry reaches AreOldDateNewDateDiffer as it is.
                If AreOldDateNewDateDiffer(.Rows(0).Item("UnMarkDate"), UnMarkDate, strOld, strNew) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "UnMarkDate", strOld, "Old UnMarkDate : " & strOld, strNew, "New UnMarkDate : " & strNew, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If (.Rows(0).Item("UnMarkRemarks").ToString.Trim <> CStr(UnMarkRemarks & "").Trim) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "UnMarkRemarks", CStr(.Rows(0).Item("UnMarkRemarks").ToString.Trim), "Old UnMarkRemarks : " & .Rows(0).Item("UnMarkRemarks").ToString.Trim, CStr(UnMarkRemarks & "").Trim, "New UnMarkRemarks: " & CStr(UnMarkRemarks & "").Trim, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                ' The unmark operator and supervisor are compared like the other numeric columns,
                ' which is how PassRejectUnMarkEntry's changes reach the history.
                If GetIntegerValue(.Rows(0).Item("UnMarkOpr")) <> UnMarkOpr Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "UnMarkOpr", CStr(GetIntegerValue(.Rows(0).Item("UnMarkOpr"))), "Old UnMarkOpr : " & GetIntegerValue(.Rows(0).Item("UnMarkOpr")), UnMarkOpr, "New UnMarkOpr: " & UnMarkOpr, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(.Rows(0).Item("UnMarkSpr")) <> UnMarkSpr Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "UnMarkSpr", CStr(GetIntegerValue(.Rows(0).Item("UnMarkSpr"))), "Old UnMarkSpr : " & GetIntegerValue(.Rows(0).Item("UnMarkSpr")), UnMarkSpr, "New UnMarkSpr: " & UnMarkSpr, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If
                If AreOldDateNewDateDiffer(.Rows(0).Item("UnMarkAuthoDate"), UnMarkAuthoDate, strOld, strNew) Then
                    bDataChanged = True
                    ObjChanges.AddChanges(9999, iBatchID, "BlackListedCustomers", "UnMarkAuthoDate", strOld, "Old UnMarkAuthoDate : " & strOld, strNew, "New UnMarkAuthoDate : " & strNew, AutoId, 0, varTranNo, Operator_Renamed, 0, 0, CorrectedNode, System.DBNull.Value, AutoId, 0, Nothing, Nothing)
                End If

            End With
        Catch ex As Exception
            ' Any failure, including one from the running-number or history objects, is wrapped
            ' and rethrown. That ends InsertUpdateRecord before FillRs runs, so nothing is saved.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub
End Class
