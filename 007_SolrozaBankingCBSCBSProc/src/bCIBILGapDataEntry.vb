' Keeps one gap-data record for an account as a set of properties, and moves values between those
' properties and the first row of a DataTable returned by dCIBILGapDataEntry. GetRecord loads the
' row and copies it into the properties through FillProperties. InsertUpdateRecord copies the
' properties back through FillRs and hands the table to the data layer to save. For updates where
' the Authorised property is 0, RecordChanges first compares the stored row with the new property
' values and writes one change-history entry per differing field, all under one batch number. The
' shared rsMain table links these steps, so an update must follow a successful GetRecord on the
' same instance.
Imports Solroza.Banking.CBS.CBSData
Public Class bCIBILGapDataEntry : Inherits BusinessCommon

    ''' <summary>
    ''' Module name that most methods pass to LANVOVEXError, so rethrown errors carry this class's
    ''' full name. RecordChanges and GetCorrectionBatchID pass the short class name instead.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCIBILGapDataEntry"

    ''' <summary>
    ''' Backing fields for the public properties. FillProperties sets each one from the column of
    ''' the same name in the loaded row, and FillRs writes each one back to that column.
    ''' </summary>
    Private mvarAutoNo As Long
    Private mvarBranchcode As Integer
    Private mvarCustId As Integer
    Private mvarAcNo As Long
    Private mvarPurposeOfFinancing As Short
    Private mvarContractNegativeStatus As Short
    Private mvarBirthSurname As String
    Private mvarFateStatus As Short
    Private mvarBusinessName As String
    Private mvarMonthlyExpense As Decimal
    Private mvarIndividualNegativeStatus As Short
    Private mvarNewTazkiraNumber As String
    Private mvarPassportIssuerCountry As Long
    Private mvarForeignUniqueId As String
    Private mvarLabourCard As String
    Private mvarIndividualResPostalCode As String
    Private mvarTradeName As String
    Private mvarLegalForm As Short
    Private mvarBusinessStatus As Short
    Private mvarNoOfEmployees As Short
    Private mvarCompanyAddressPostalCode As String
    Private mvarAdditionalInformation As String
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarOperatorId As Integer
    Private mvarSupervisorId As Integer
    ''' <summary>
    ''' The two dates are held as Object so they can be Nothing when the column is null. FillRs
    ''' writes DBNull for any value that IsDate rejects, so a non-date assigned here is saved as
    ''' null.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarAuthorisedDate As Object

    ''' <summary>
    ''' Working table shared by GetRecord, InsertUpdateRecord, RecordChanges and both fill methods;
    ''' only its first row is read or written. It starts as an empty table with no columns, not
    ''' Nothing, so it has no row to use until GetRecord or an insert fills it.
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Row picked by InsertUpdateRecord: the new row on insert, or the first loaded row on update.
    ''' FillRs writes through rsMain.Rows(0), which is this same row in both cases.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Set to True by RecordChanges whenever a compared field differs. This class never sets it
    ''' back to False, so it reports a change seen in any save made by this instance.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Batch number taken by the last RecordChanges call. It is public and keeps its value after
    ''' the save returns, so the caller can read the batch under which the change-history rows were
    ''' written.
    ''' </summary>
    Public iBatchID As Integer

    ''' <summary>
    ''' AutoNo is the key that InsertUpdateRecord uses for its insert-mode fetch, while GetRecord
    ''' and PassReject look records up by account number.
    ''' </summary>
    Public Property AutoNo() As Long
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Long)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchcode = Value
        End Set
    End Property

    Public Property CustId() As Integer
        Get
            CustId = mvarCustId
        End Get
        Set(ByVal Value As Integer)
            mvarCustId = Value
        End Set
    End Property

    ''' <summary>
    ''' AcNo is passed to AddChanges in two argument positions for every change-history entry that
    ''' RecordChanges writes.
    ''' </summary>
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property PurposeOfFinancing() As Short
        Get
            PurposeOfFinancing = mvarPurposeOfFinancing
        End Get
        Set(ByVal Value As Short)
            mvarPurposeOfFinancing = Value
        End Set
    End Property

    Public Property ContractNegativeStatus() As Short
        Get
            ContractNegativeStatus = mvarContractNegativeStatus
        End Get
        Set(ByVal Value As Short)
            mvarContractNegativeStatus = Value
        End Set
    End Property

    Public Property BirthSurname() As String
        Get
            BirthSurname = mvarBirthSurname
        End Get
        Set(ByVal Value As String)
            mvarBirthSurname = Value
        End Set
    End Property

    Public Property FateStatus() As Short
        Get
            FateStatus = mvarFateStatus
        End Get
        Set(ByVal Value As Short)
            mvarFateStatus = Value
        End Set
    End Property

    Public Property BusinessName() As String
        Get
            BusinessName = mvarBusinessName
        End Get
        Set(ByVal Value As String)
            mvarBusinessName = Value
        End Set
    End Property

    Public Property MonthlyExpense() As Decimal
        Get
            MonthlyExpense = mvarMonthlyExpense
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthlyExpense = Value
        End Set
    End Property

    Public Property IndividualNegativeStatus() As Short
        Get
            IndividualNegativeStatus = mvarIndividualNegativeStatus
        End Get
        Set(ByVal Value As Short)
            mvarIndividualNegativeStatus = Value
        End Set
    End Property

    Public Property NewTazkiraNumber() As String
        Get
            NewTazkiraNumber = mvarNewTazkiraNumber
        End Get
        Set(ByVal Value As String)
            mvarNewTazkiraNumber = Value
        End Set
    End Property

    Public Property PassportIssuerCountry() As Long
        Get
            PassportIssuerCountry = mvarPassportIssuerCountry
        End Get
        Set(ByVal Value As Long)
            mvarPassportIssuerCountry = Value
        End Set
    End Property

    Public Property ForeignUniqueId() As String
        Get
            ForeignUniqueId = mvarForeignUniqueId
        End Get
        Set(ByVal Value As String)
            mvarForeignUniqueId = Value
        End Set
    End Property

    Public Property LabourCard() As String
        Get
            LabourCard = mvarLabourCard
        End Get
        Set(ByVal Value As String)
            mvarLabourCard = Value
        End Set
    End Property

    Public Property IndividualResPostalCode() As String
        Get
            IndividualResPostalCode = mvarIndividualResPostalCode
        End Get
        Set(ByVal Value As String)
            mvarIndividualResPostalCode = Value
        End Set
    End Property

    Public Property TradeName() As String
        Get
            TradeName = mvarTradeName
        End Get
        Set(ByVal Value As String)
            mvarTradeName = Value
        End Set
    End Property

    Public Property LegalForm() As Short
        Get
            LegalForm = mvarLegalForm
        End Get
        Set(ByVal Value As Short)
            mvarLegalForm = Value
        End Set
    End Property

    Public Property BusinessStatus() As Short
        Get
            BusinessStatus = mvarBusinessStatus
        End Get
        Set(ByVal Value As Short)
            mvarBusinessStatus = Value
        End Set
    End Property

    Public Property NoOfEmployees() As Short
        Get
            NoOfEmployees = mvarNoOfEmployees
        End Get
        Set(ByVal Value As Short)
            mvarNoOfEmployees = Value
        End Set
    End Property

    Public Property CompanyAddressPostalCode() As String
        Get
            CompanyAddressPostalCode = mvarCompanyAddressPostalCode
        End Get
        Set(ByVal Value As String)
            mvarCompanyAddressPostalCode = Value
        End Set
    End Property

    Public Property AdditionalInformation() As String
        Get
            AdditionalInformation = mvarAdditionalInformation
        End Get
        Set(ByVal Value As String)
            mvarAdditionalInformation = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets Status to 0 or 9. FillRs saves it, but RecordChanges does not compare it, so
    ''' a status change writes no history entry.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' InsertUpdateRecord reads this property to decide whether changes are logged: RecordChanges
    ''' runs only when the value is 0.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperatorId
        End Get
        Set(ByVal Value As Integer)
            mvarOperatorId = Value
        End Set
    End Property

    Public Property SupervisorId() As Integer
        Get
            SupervisorId = mvarSupervisorId
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisorId = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing after a row with a null EntryDate is loaded; a value that is not a date is
    ''' saved as null.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property AuthorisedDate() As Object
        Get
            AuthorisedDate = mvarAuthorisedDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisedDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Any failure, including an empty table, is rethrown through LANVOVEXError with this method's
    ''' name.
    ''' </summary>
    Private Sub FillProperties()
        Dim rs As DataTable
        Try
            rs = rsMain
            ' IIf evaluates both branches, so each column is read even when it is null. The DBNull
            ' test picks 0, "" or Nothing, and the Object result is converted to the property's
            ' type when assigned. Example: a null MonthlyExpense gives 0, and a null TradeName
            ' gives "".
            AutoNo = IIf(IsDBNull(rs.Rows(0)("AutoNo")), 0, rs.Rows(0)("AutoNo"))
            BranchCode = IIf(IsDBNull(rs.Rows(0)("BranchCode")), 0, rs.Rows(0)("BranchCode"))
            CustId = IIf(IsDBNull(rs.Rows(0)("CustId")), 0, rs.Rows(0)("CustId"))
            AcNo = IIf(IsDBNull(rs.Rows(0)("AcNo")), 0, rs.Rows(0)("AcNo"))
            PurposeOfFinancing = IIf(IsDBNull(rs.Rows(0)("PurposeOfFinancing")), 0, rs.Rows(0)("PurposeOfFinancing"))
            ContractNegativeStatus = IIf(IsDBNull(rs.Rows(0)("ContractNegativeStatus")), 0, rs.Rows(0)("ContractNegativeStatus"))
            BirthSurname = IIf(IsDBNull(rs.Rows(0)("BirthSurname")), "", rs.Rows(0)("BirthSurname"))
            FateStatus = IIf(IsDBNull(rs.Rows(0)("FateStatus")), 0, rs.Rows(0)("FateStatus"))
            BusinessName = IIf(IsDBNull(rs.Rows(0)("BusinessName")), "", rs.Rows(0)("BusinessName"))
            MonthlyExpense = IIf(IsDBNull(rs.Rows(0)("MonthlyExpense")), 0, rs.Rows(0)("MonthlyExpense"))
            IndividualNegativeStatus = IIf(IsDBNull(rs.Rows(0)("IndividualNegativeStatus")), 0, rs.Rows(0)("IndividualNegativeStatus"))
            NewTazkiraNumber = IIf(IsDBNull(rs.Rows(0)("NewTazkiraNumber")), "", rs.Rows(0)("NewTazkiraNumber"))
            PassportIssuerCountry = IIf(IsDBNull(rs.Rows(0)("PassportIssuerCountry")), 0, rs.Rows(0)("PassportIssuerCountry"))
            ForeignUniqueId = IIf(IsDBNull(rs.Rows(0)("ForeignUniqueId")), "", rs.Rows(0)("ForeignUniqueId"))
            LabourCard = IIf(IsDBNull(rs.Rows(0)("LabourCard")), "", rs.Rows(0)("LabourCard"))
            IndividualResPostalCode = IIf(IsDBNull(rs.Rows(0)("IndividualResPostalCode")), "", rs.Rows(0)("IndividualResPostalCode"))
            TradeName = IIf(IsDBNull(rs.Rows(0)("TradeName")), "", rs.Rows(0)("TradeName"))
            LegalForm = IIf(IsDBNull(rs.Rows(0)("LegalForm")), 0, rs.Rows(0)("LegalForm"))
            BusinessStatus = IIf(IsDBNull(rs.Rows(0)("BusinessStatus")), 0, rs.Rows(0)("BusinessStatus"))
            NoOfEmployees = IIf(IsDBNull(rs.Rows(0)("NoOfEmployees")), 0, rs.Rows(0)("NoOfEmployees"))
            CompanyAddressPostalCode = IIf(IsDBNull(rs.Rows(0)("CompanyAddressPostalCode")), "", rs.Rows(0)("CompanyAddressPostalCode"))
            AdditionalInformation = IIf(IsDBNull(rs.Rows(0)("AdditionalInformation")), "", rs.Rows(0)("AdditionalInformation"))
            Status = IIf(IsDBNull(rs.Rows(0)("Status")), 0, rs.Rows(0)("Status"))
            Authorised = IIf(IsDBNull(rs.Rows(0)("Authorised")), 0, rs.Rows(0)("Authorised"))
            OperatorId = IIf(IsDBNull(rs.Rows(0)("OperatorId")), 0, rs.Rows(0)("OperatorId"))
            SupervisorId = IIf(IsDBNull(rs.Rows(0)("SupervisorId")), 0, rs.Rows(0)("SupervisorId"))
            ' Null dates become Nothing rather than a default date. FillRs turns Nothing back into
            ' DBNull, because IsDate(Nothing) is False, so a null date survives a load-and-save
            ' round trip.
            EntryDate = IIf(IsDBNull(rs.Rows(0)("EntryDate")), Nothing, rs.Rows(0)("EntryDate"))
            AuthorisedDate = IIf(IsDBNull(rs.Rows(0)("AuthorisedDate")), Nothing, rs.Rows(0)("AuthorisedDate"))

            ' Only the local reference is cleared here; rsMain still holds the table, and
            ' InsertUpdateRecord reuses it in update mode.
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every property into the first row of rsMain, the reverse of FillProperties. rsMain
    ''' must already hold that row and its columns; InsertUpdateRecord makes sure of this before
    ''' calling it, and any missing row or column is rethrown under this method's name.
    ''' </summary>
    Private Sub FillRs()
        Dim rs As DataTable
        Try
            rs = rsMain
            rs.Rows(0)("AutoNo") = AutoNo
            rs.Rows(0)("BranchCode") = BranchCode
            rs.Rows(0)("CustId") = CustId
            rs.Rows(0)("AcNo") = AcNo
            rs.Rows(0)("PurposeOfFinancing") = PurposeOfFinancing
            rs.Rows(0)("ContractNegativeStatus") = ContractNegativeStatus
            ' Empty text is stored as DBNull. VB string equality treats Nothing as "", so an
            ' unassigned text property is also saved as null. A text column read as "" therefore
            ' goes back as null, but a null numeric column, read as 0 by FillProperties, is saved
            ' as 0.
            rs.Rows(0)("BirthSurname") = IIf(BirthSurname = "", System.DBNull.Value, BirthSurname)
            rs.Rows(0)("FateStatus") = FateStatus
            rs.Rows(0)("BusinessName") = IIf(BusinessName = "", System.DBNull.Value, BusinessName)
            rs.Rows(0)("MonthlyExpense") = MonthlyExpense
            rs.Rows(0)("IndividualNegativeStatus") = IndividualNegativeStatus
            rs.Rows(0)("NewTazkiraNumber") = IIf(NewTazkiraNumber = "", System.DBNull.Value, NewTazkiraNumber)
            rs.Rows(0)("PassportIssuerCountry") = PassportIssuerCountry
            rs.Rows(0)("ForeignUniqueId") = IIf(ForeignUniqueId = "", System.DBNull.Value, ForeignUniqueId)
            rs.Rows(0)("LabourCard") = IIf(LabourCard = "", System.DBNull.Value, LabourCard)
            rs.Rows(0)("IndividualResPostalCode") = IIf(IndividualResPostalCode = "", System.DBNull.Value, IndividualResPostalCode)
            rs.Rows(0)("TradeName") = IIf(TradeName = "", System.DBNull.Value, TradeName)
            rs.Rows(0)("LegalForm") = LegalForm
            rs.Rows(0)("BusinessStatus") = BusinessStatus
            rs.Rows(0)("NoOfEmployees") = NoOfEmployees
            rs.Rows(0)("CompanyAddressPostalCode") = IIf(CompanyAddressPostalCode = "", System.DBNull.Value, CompanyAddressPostalCode)
            rs.Rows(0)("AdditionalInformation") = IIf(AdditionalInformation = "", System.DBNull.Value, AdditionalInformation)
            rs.Rows(0)("Status") = Status
            rs.Rows(0)("Authorised") = Authorised
            rs.Rows(0)("OperatorId") = OperatorId
            rs.Rows(0)("SupervisorId") = SupervisorId

            ' IsDate accepts a Date or a string that parses as a date; Nothing or any other value
            ' is written as DBNull. PassReject sends its workingDate through this path as
            ' AuthorisedDate.
            If IsDate(EntryDate) Then
                rs.Rows(0)("EntryDate") = EntryDate
            Else
                rs.Rows(0)("EntryDate") = DBNull.Value
            End If

            If IsDate(AuthorisedDate) Then
                rs.Rows(0)("AuthorisedDate") = AuthorisedDate
            Else
                rs.Rows(0)("AuthorisedDate") = DBNull.Value
            End If

            rs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the given account number into rsMain. When at least one row comes back,
    ''' it copies the first row into the properties and returns True. With no rows it returns False,
    ''' the default result, and leaves the properties as they were, but rsMain is still replaced by
    ''' the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal acno As Long, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim dmCIBILGapDataEntry As New dCIBILGapDataEntry

        Try
            dmCIBILGapDataEntry = New Solroza.Banking.CBS.CBSData.dCIBILGapDataEntry
            rsMain = dmCIBILGapDataEntry.GetRecord(acno, sQuery)
            ' This check guards FillProperties, which reads Rows(0) and would throw on an empty
            ' table.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else

                ' Leaving here returns False without touching the properties.
                dmCIBILGapDataEntry = Nothing
                Exit Function
            End If
            dmCIBILGapDataEntry = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds the row to save from the current properties, passes rsMain to the data layer and
    ''' returns the data layer's result. For Insert, it fetches by AutoNo to get a table shaped like
    ''' the stored record, replaces its rows with one new row and fills it. For any other mode, it
    ''' uses the row already loaded by GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dmCIBILGapDataEntry As New dCIBILGapDataEntry
        Dim bRec As Boolean
        Try
            dmCIBILGapDataEntry = New Solroza.Banking.CBS.CBSData.dCIBILGapDataEntry
            ' rsMain is created as an empty table, so the Is Nothing test does not fire on a new
            ' instance. In update mode the row must come from an earlier successful GetRecord;
            ' otherwise Rows(0) below throws and the error is rethrown under this method's name.
            If (rsMain Is Nothing) Or (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                rsMain = New DataTable
                rsMain = dmCIBILGapDataEntry.GetRecord(AutoNo, Nothing)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Any row returned by the data layer is dropped from the table first, so the new
                ' row becomes the first row.
                rsMain.Rows.Clear()
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
                ' RecordChanges must run before FillRs, because it compares the stored row against
                ' the properties. Once FillRs overwrites the row, both sides match and nothing
                ' would be logged. PassReject sets Authorised to 1 before saving, so its save logs
                ' no history.
                If Authorised = 0 Then
                    RecordChanges()
                End If
            End If
            FillRs()

            ' The data layer saves the whole table, which holds exactly one row on insert and the
            ' loaded row on update.
            bRec = dmCIBILGapDataEntry.InsertUpdateRecord(rsMain)
            dmCIBILGapDataEntry = Nothing
            Return bRec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's list table straight through. It does not touch rsMain or the
    ''' properties, so calling it between GetRecord and a save does not affect that save.
    ''' </summary>
    Public Function GetList() As System.Data.DataTable
        Try
            Dim dmCIBILGapDataEntry As New dCIBILGapDataEntry
            Dim rsList As DataTable = New DataTable
            rsList = dmCIBILGapDataEntry.GetList()

            GetList = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each tracked column of rsMain's first row with the matching property and writes one
    ''' bChangeHistory.AddChanges entry for each difference. Key, status, authorisation, operator,
    ''' supervisor and date fields are not compared. A null column is read as 0 or "" first, so it
    ''' counts as unchanged when the property holds 0 or "".
    ''' </summary>
    Private Sub RecordChanges()
        Dim dEff As Object

        'for changes dealing with multiple variables 
        Dim str_AdditionalInformation As String
        Dim TranCat As Short = 0
        Dim CustName As String
        Dim bhistory As bChangeHistory
        Dim str_BirthSurname As String
        Dim str_BusinessName As String
        Dim str_ForeignUniqueId As String
        Dim str_LabourCard As String
        Dim str_CompanyAddressPostalCode As String
        Dim intNoOfEmployees As Short
        Dim lngPassportIssuerCountry As Long
        Dim sNewTazkiraNumber As String
        Dim int_BusinessStatus As Short
        Dim str_TradeName As String
        Dim shLegalForm As Short
        Dim dbl_MonthlyExpense As Decimal
        Dim shPurposeOfFinancing As Short
        Dim shContractNegativeStatus As Short
        Dim FinStatus As Short
        Dim IndNegativeStatus As Short
        Dim IndResPostalCode As String
        Dim shIndex As Short
        Dim shChangeauth As Short

        Try
            ' The same shIndex value is passed to FetchWorkingDate and to every AddChanges call;
            ' shChangeauth reaches AddChanges as 1 through Val(CStr(...)).
            shIndex = 9999
            shChangeauth = 1

            ' The working date and the batch number are each fetched once, so all entries from one
            ' save share the same effective date and batch. A batch number is used up even when no
            ' field differs.
            dEff = FetchWorkingDate(shIndex)
            iBatchID = GetCorrectionBatchID()
            With rsMain
                'for changes dealing with multiple variables 
                shPurposeOfFinancing = IIf(IsDBNull(.Rows(0).Item("PurposeOfFinancing")), 0, .Rows(0).Item("PurposeOfFinancing"))
                shContractNegativeStatus = IIf(IsDBNull(.Rows(0).Item("ContractNegativeStatus")), 0, .Rows(0).Item("ContractNegativeStatus"))
                str_BirthSurname = IIf(IsDBNull(.Rows(0).Item("BirthSurname")), "", .Rows(0).Item("BirthSurname"))
                FinStatus = IIf(IsDBNull(.Rows(0).Item("FateStatus")), 0, .Rows(0).Item("FateStatus"))
                str_BusinessName = IIf(IsDBNull(.Rows(0).Item("BusinessName")), "", .Rows(0).Item("BusinessName"))
                dbl_MonthlyExpense = IIf(IsDBNull(.Rows(0).Item("MonthlyExpense")), 0, .Rows(0).Item("MonthlyExpense"))
                IndNegativeStatus = IIf(IsDBNull(.Rows(0).Item("IndividualNegativeStatus")), 0, .Rows(0).Item("IndividualNegativeStatus"))
                sNewTazkiraNumber = IIf(IsDBNull(.Rows(0).Item("NewTazkiraNumber")), "", .Rows(0).Item("NewTazkiraNumber"))
                lngPassportIssuerCountry = IIf(IsDBNull(.Rows(0).Item("PassportIssuerCountry")), 0, .Rows(0).Item("PassportIssuerCountry"))
                str_ForeignUniqueId = IIf(IsDBNull(.Rows(0).Item("ForeignUniqueId")), "", .Rows(0).Item("ForeignUniqueId"))
                str_LabourCard = IIf(IsDBNull(.Rows(0).Item("LabourCard")), "", .Rows(0).Item("LabourCard"))
                IndResPostalCode = IIf(IsDBNull(.Rows(0).Item("IndividualResPostalCode")), "", .Rows(0).Item("IndividualResPostalCode"))
                str_TradeName = IIf(IsDBNull(.Rows(0).Item("TradeName")), "", .Rows(0).Item("TradeName"))
                shLegalForm = IIf(IsDBNull(.Rows(0).Item("LegalForm")), 0, .Rows(0).Item("LegalForm"))
                int_BusinessStatus = IIf(IsDBNull(.Rows(0).Item("BusinessStatus")), 0, .Rows(0).Item("BusinessStatus"))
                intNoOfEmployees = IIf(IsDBNull(.Rows(0).Item("NoOfEmployees")), 0, .Rows(0).Item("NoOfEmployees"))
                str_CompanyAddressPostalCode = IIf(IsDBNull(.Rows(0).Item("CompanyAddressPostalCode")), "", .Rows(0).Item("CompanyAddressPostalCode"))
                str_AdditionalInformation = IIf(IsDBNull(.Rows(0).Item("AdditionalInformation")), "", .Rows(0).Item("AdditionalInformation"))
                ' A single bChangeHistory instance writes every entry for this save.
                bhistory = New bChangeHistory

                ' Numeric fields are compared as text. Example: stored 2 and property 2 give "2" =
                ' "2", so nothing is logged. Stored 2 and property 3 log old "2" and new "3", with
                ' the labels "Old PurposeOfFinancing : 2" and "New PurposeOfFinancing : 3".
                If CStr(shPurposeOfFinancing) <> CStr(PurposeOfFinancing) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "PurposeOfFinancing", CStr(shPurposeOfFinancing), "Old PurposeOfFinancing : " & CStr(shPurposeOfFinancing), CStr(PurposeOfFinancing), "New PurposeOfFinancing : " & CStr(PurposeOfFinancing), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If CStr(shContractNegativeStatus) <> CStr(ContractNegativeStatus) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "ContractNegativeStatus", CStr(shContractNegativeStatus), "Old ContractNegativeStatus : " & CStr(shContractNegativeStatus), CStr(ContractNegativeStatus), "New ContractNegativeStatus : " & CStr(ContractNegativeStatus), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                ' The = operator treats Nothing as equal to "", so a property that was never
                ' assigned matches a null column and is not logged.
                If str_BirthSurname <> BirthSurname Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "BirthSurname", str_BirthSurname, "Old BirthSurname : " & str_BirthSurname, BirthSurname, "New BirthSurname : " & BirthSurname, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If CStr(FinStatus) <> CStr(FateStatus) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "FateStatus", CStr(FinStatus), "Old FateStatus : " & CStr(FinStatus), CStr(FateStatus), "New FateStatus : " & CStr(FateStatus), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If str_BusinessName <> BusinessName Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "BusinessName", str_BusinessName, "Old BusinessName : " & str_BusinessName, BusinessName, "New BusinessName : " & BusinessName, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                ' MonthlyExpense is compared and logged in the text form that CStr gives the
                ' Decimal. Example: a stored 1200 and an entered 1350.75 log old "1200" and new
                ' "1350.75".
                If CStr(dbl_MonthlyExpense) <> CStr(MonthlyExpense) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "MonthlyExpense", CStr(dbl_MonthlyExpense), "Old MonthlyExpense : " & CStr(dbl_MonthlyExpense), CStr(MonthlyExpense), "New MonthlyExpense : " & CStr(MonthlyExpense), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If CStr(IndNegativeStatus) <> CStr(IndividualNegativeStatus) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "IndividualNegativeStatus", CStr(IndNegativeStatus), "Old IndividualNegativeStatus : " & CStr(IndNegativeStatus), CStr(IndividualNegativeStatus), "New IndividualNegativeStatus : " & CStr(IndividualNegativeStatus), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If sNewTazkiraNumber <> NewTazkiraNumber Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "NewTazkiraNumber", sNewTazkiraNumber, "Old NewTazkiraNumber : " & sNewTazkiraNumber, NewTazkiraNumber, "New NewTazkiraNumber : " & NewTazkiraNumber, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                ' PassportIssuerCountry is a Long but goes through the same text comparison as the
                ' Short fields.
                If CStr(lngPassportIssuerCountry) <> CStr(PassportIssuerCountry) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "PassportIssuerCountry", CStr(lngPassportIssuerCountry), "Old PassportIssuerCountry : " & CStr(lngPassportIssuerCountry), CStr(PassportIssuerCountry), "New PassportIssuerCountry : " & CStr(PassportIssuerCountry), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If str_ForeignUniqueId <> ForeignUniqueId Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "ForeignUniqueId", str_ForeignUniqueId, "Old ForeignUniqueId : " & str_ForeignUniqueId, ForeignUniqueId, "New ForeignUniqueId : " & ForeignUniqueId, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If str_LabourCard <> LabourCard Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "LabourCard", str_LabourCard, "Old LabourCard : " & str_LabourCard, LabourCard, "New LabourCard : " & LabourCard, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If IndResPostalCode <> IndividualResPostalCode Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "IndividualResPostalCode", IndResPostalCode, "Old IndividualResPostalCode : " & IndResPostalCode, IndividualResPostalCode, "New IndividualResPostalCode : " & IndividualResPostalCode, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If str_TradeName <> TradeName Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "TradeName", str_TradeName, "Old TradeName : " & str_TradeName, TradeName, "New TradeName : " & TradeName, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If CStr(shLegalForm) <> CStr(LegalForm) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "LegalForm", CStr(shLegalForm), "Old LegalForm : " & CStr(shLegalForm), CStr(LegalForm), "New LegalForm : " & CStr(LegalForm), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If CStr(int_BusinessStatus) <> CStr(BusinessStatus) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "BusinessStatus", CStr(int_BusinessStatus), "Old BusinessStatus : " & CStr(int_BusinessStatus), CStr(BusinessStatus), "New BusinessStatus : " & CStr(BusinessStatus), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If CStr(intNoOfEmployees) <> CStr(NoOfEmployees) Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "NoOfEmployees", CStr(intNoOfEmployees), "Old NoOfEmployees : " & CStr(intNoOfEmployees), CStr(NoOfEmployees), "New NoOfEmployees : " & CStr(NoOfEmployees), AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                If str_CompanyAddressPostalCode <> CompanyAddressPostalCode Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "CompanyAddressPostalCode", str_CompanyAddressPostalCode, "Old CompanyAddressPostalCode : " & str_CompanyAddressPostalCode, CompanyAddressPostalCode, "New CompanyAddressPostalCode : " & CompanyAddressPostalCode, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

                ' This is the last compared field. When every field matches, no entry is written,
                ' but the batch number has still been taken and bDataChanged keeps any earlier
                ' True.
                If str_AdditionalInformation <> AdditionalInformation Then
                    bDataChanged = True
                    'check and record chnages in DB
                    bhistory.AddChanges(shIndex, iBatchID, "CIBILGapDataEntry", "AdditionalInformation", str_AdditionalInformation, "Old AdditionalInformation : " & str_AdditionalInformation, AdditionalInformation, "New AdditionalInformation : " & AdditionalInformation, AcNo, 0, dEff, 0, 0, 0, 0, DBNull.Value, AcNo, 0, Val(CStr(shChangeauth)), Nothing)
                End If

            End With
        Catch ex As Exception
            ' Errors here are reported under the short class name rather than g_modName.
            Throw LANVOVEXError(ex, "RecordChanges", "bCIBILGapDataEntry")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the next value from the ChangeHistoryBatchID running-number sequence through
    ''' bRunningNumbers. Each call uses up one number, and failures are rethrown under the name
    ''' GetCorrectionBatchId.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim dmRunningNumber As New bRunningNumbers
        Try
            GetCorrectionBatchID = dmRunningNumber.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", "bCIBILGapDataEntry")
        End Try
    End Function

    ''' <summary>
    ''' Loads the record by account number and marks it authorised by the given supervisor on the
    ''' given working date. It sets Status from the pass/reject choice and saves the record as an
    ''' update.
    ''' </summary>
    Public Function PassReject(ByVal acno As Long, ByVal iSpr As Integer, ByVal workingDate As Object, ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            ' The result is set to False before the lookup. It becomes True only when the record
            ' is found and InsertUpdateRecord succeeds; only an exception leaves this method
            ' early.
            PassReject = False
            ' The lookup must succeed first, because InsertUpdateRecord in update mode reuses the
            ' rsMain that GetRecord loaded. No sQuery is passed, so the data layer gets Nothing
            ' for it.
            If GetRecord(acno) Then
                AuthorisedDate = workingDate
                SupervisorId = iSpr
                ' Authorised is set to 1 before the save, so InsertUpdateRecord skips
                ' RecordChanges and the authorisation itself writes no change-history entries.
                Authorised = 1
                ' Example: Pass sets Status to 0; Reject, or any other enum value, sets it to 9.
                If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    Status = 0
                Else
                    Status = 9
                End If
                ' A False result from the save leaves PassReject False, while the property changes
                ' made above stay on this instance.
                If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                    PassReject = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

End Class
