' Holds one borrower master record as typed properties and moves it between those properties and a
' DataTable supplied by dBorrowerMaster. GetRecord loads the table for a customer, and
' FillProperties copies its first row into the properties, turning nulls into 0, empty strings or
' DBNull.Value. InsertUpdateRecord prepares the table, and FillRs writes the properties back,
' turning 0 and empty strings into nulls, before dBorrowerMaster saves it. The rsMain table is
' state shared between these calls: an update works on the row GetRecord last loaded, while an
' insert replaces it with a fresh empty row. Each step rethrows its errors through LANVOVEXError
' with the procedure and module names.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Every public property is a plain get and set over a private field with no checks, so any
''' defaulting of values happens only in FillProperties and FillRs, where values cross to or from
''' the table.
''' </summary>
Public Class bBorrowerMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each procedure name to LANVOVEXError, so a rethrown error shows which member of this
    ''' class failed.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBorrowerMaster"

    ''' <summary>
    ''' Until a record is loaded or the caller sets a value, each field holds its type's default: 0
    ''' for numbers and Nothing for strings and the Object dates.
    ''' </summary>
    Private mvarCustomerCode As Integer    'local copy
    Public Property CustomerCode() As Integer
        Get
            CustomerCode = mvarCustomerCode
        End Get
        Set(ByVal value As Integer)
            mvarCustomerCode = value
        End Set
    End Property

    Private mvarGroupCode As Integer    'local copy
    Public Property GroupCode() As Integer
        Get
            GroupCode = mvarGroupCode
        End Get
        Set(ByVal value As Integer)
            mvarGroupCode = value
        End Set
    End Property

    Private mvarFileNo As String    'local copy
    Public Property FileNo() As String
        Get
            FileNo = mvarFileNo
        End Get
        Set(ByVal value As String)
            mvarFileNo = value
        End Set
    End Property

    Private mvarFileLocation As String    'local copy
    Public Property FileLocation() As String
        Get
            FileLocation = mvarFileLocation
        End Get
        Set(ByVal value As String)
            mvarFileLocation = value
        End Set
    End Property

    Private mvarClass As String    'local copy
    ''' <summary>
    ''' The property is Class1, while the column is "Class", a reserved word in Visual Basic;
    ''' FillProperties and FillRs map one to the other.
    ''' </summary>
    Public Property Class1() As String
        Get
            Class1 = mvarClass
        End Get
        Set(ByVal value As String)
            mvarClass = value
        End Set
    End Property

    Private mvarProvidentFundNo As Integer    'local copy
    Public Property ProvidentFundNo() As Integer
        Get
            ProvidentFundNo = mvarProvidentFundNo
        End Get
        Set(ByVal value As Integer)
            mvarProvidentFundNo = value
        End Set
    End Property

    Private mvarRelativeProvidentFundNo As Integer    'local copy
    Public Property RelativeProvidentFundNo() As Integer
        Get
            RelativeProvidentFundNo = mvarRelativeProvidentFundNo
        End Get
        Set(ByVal value As Integer)
            mvarRelativeProvidentFundNo = value
        End Set
    End Property

    Private mvarDesignationNumber As Integer    'local copy
    Public Property DesignationNumber() As Integer
        Get
            DesignationNumber = mvarDesignationNumber
        End Get
        Set(ByVal value As Integer)
            mvarDesignationNumber = value
        End Set
    End Property

    Private mvarCompanyName As String    'local copy
    Public Property CompanyName() As String
        Get
            CompanyName = mvarCompanyName
        End Get
        Set(ByVal value As String)
            mvarCompanyName = value
        End Set
    End Property

    Private mvarSalary As Decimal    'local copy
    Public Property Salary() As Decimal
        Get
            Salary = mvarSalary
        End Get
        Set(ByVal value As Decimal)
            mvarSalary = value
        End Set
    End Property

    Private mvarITOaNo As String    'local copy
    Public Property ITOaNo() As String
        Get
            ITOaNo = mvarITOaNo
        End Get
        Set(ByVal value As String)
            mvarITOaNo = value
        End Set
    End Property

    Private mvarSSINumber As String    'local copy
    Public Property SSINumber() As String
        Get
            SSINumber = mvarSSINumber
        End Get
        Set(ByVal value As String)
            mvarSSINumber = value
        End Set
    End Property

    ''' <summary>
    ''' SSIDate, CSTDate and SebiDate are typed Object, which lets them hold DBNull.Value for a
    ''' missing date; FillRs uses IsBlankDate to decide which values count as missing.
    ''' </summary>
    Private mvarSSIDate As Object    'local copy
    Public Property SSIDate() As Object
        Get
            SSIDate = mvarSSIDate
        End Get
        Set(ByVal value As Object)
            mvarSSIDate = value
        End Set
    End Property

    Private mvarCSTNumber As String    'local copy
    Public Property CSTNumber() As String
        Get
            CSTNumber = mvarCSTNumber
        End Get
        Set(ByVal value As String)
            mvarCSTNumber = value
        End Set
    End Property

    Private mvarCSTDate As Object    'local copy
    Public Property CSTDate() As Object
        Get
            CSTDate = mvarCSTDate
        End Get
        Set(ByVal value As Object)
            mvarCSTDate = value
        End Set
    End Property

    Private mvarExciseNumber As String    'local copy
    Public Property ExciseNumber() As String
        Get
            ExciseNumber = mvarExciseNumber
        End Get
        Set(ByVal value As String)
            mvarExciseNumber = value
        End Set
    End Property

    Private mvarExporter As String    'local copy
    Public Property Exporter() As String
        Get
            Exporter = mvarExporter
        End Get
        Set(ByVal value As String)
            mvarExporter = value
        End Set
    End Property

    Private mvarCompanyRegistrationNumber As String    'local copy
    Public Property CompanyRegistrationNumber() As String
        Get
            CompanyRegistrationNumber = mvarCompanyRegistrationNumber
        End Get
        Set(ByVal value As String)
            mvarCompanyRegistrationNumber = value
        End Set
    End Property

    Private mvarAuthorisedCapital As Integer    'local copy
    Public Property AuthorisedCapital() As Integer
        Get
            AuthorisedCapital = mvarAuthorisedCapital
        End Get
        Set(ByVal value As Integer)
            mvarAuthorisedCapital = value
        End Set
    End Property

    Private mvarPaidUpCapital As Integer    'local copy
    Public Property PaidUpCapital() As Integer
        Get
            PaidUpCapital = mvarPaidUpCapital
        End Get
        Set(ByVal value As Integer)
            mvarPaidUpCapital = value
        End Set
    End Property

    Private mvarSebiNumber As String    'local copy
    Public Property SebiNumber() As String
        Get
            SebiNumber = mvarSebiNumber
        End Get
        Set(ByVal value As String)
            mvarSebiNumber = value
        End Set
    End Property

    Private mvarSebiDate As Object    'local copy
    Public Property SebiDate() As Object
        Get
            SebiDate = mvarSebiDate
        End Get
        Set(ByVal value As Object)
            mvarSebiDate = value
        End Set
    End Property

    Private mvarBrokerNumber As String    'local copy
    Public Property BrokerNumber() As String
        Get
            BrokerNumber = mvarBrokerNumber
        End Get
        Set(ByVal value As String)
            mvarBrokerNumber = value
        End Set
    End Property

    Private mvarDrivinglicenceNumber As String    'local copy
    Public Property DrivinglicenceNumber() As String
        Get
            DrivinglicenceNumber = mvarDrivinglicenceNumber
        End Get
        Set(ByVal value As String)
            mvarDrivinglicenceNumber = value
        End Set
    End Property

    Private mvarCar1 As String    'local copy
    Public Property Car1() As String
        Get
            Car1 = mvarCar1
        End Get
        Set(ByVal value As String)
            mvarCar1 = value
        End Set
    End Property

    Private mvarCar2 As String    'local copy
    Public Property Car2() As String
        Get
            Car2 = mvarCar2
        End Get
        Set(ByVal value As String)
            mvarCar2 = value
        End Set
    End Property

    Private mvarReferenceDirect As String    'local copy
    Public Property ReferenceDirect() As String
        Get
            ReferenceDirect = mvarReferenceDirect
        End Get
        Set(ByVal value As String)
            mvarReferenceDirect = value
        End Set
    End Property

    Private mvarPropertyNumber As String    'local copy
    Public Property PropertyNumber() As String
        Get
            PropertyNumber = mvarPropertyNumber
        End Get
        Set(ByVal value As String)
            mvarPropertyNumber = value
        End Set
    End Property

    Private mvarPropertyDetails As String    'local copy
    ''' <summary>
    ''' In both FillProperties and FillRs this property maps to the table column "Property", not a
    ''' column named PropertyDetails.
    ''' </summary>
    Public Property PropertyDetails() As String
        Get
            PropertyDetails = mvarPropertyDetails
        End Get
        Set(ByVal value As String)
            mvarPropertyDetails = value
        End Set
    End Property

    Private mvarSanction As String    'local copy
    Public Property Sanction() As String
        Get
            Sanction = mvarSanction
        End Get
        Set(ByVal value As String)
            mvarSanction = value
        End Set
    End Property

    Private mvarOtherAsset As String    'local copy
    Public Property OtherAsset() As String
        Get
            OtherAsset = mvarOtherAsset
        End Get
        Set(ByVal value As String)
            mvarOtherAsset = value
        End Set
    End Property

    Private mvarRemark As String    'local copy
    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal value As String)
            mvarRemark = value
        End Set
    End Property


    ''' <summary>
    ''' Filled by GetRecord or rebuilt by InsertUpdateRecord; FillProperties and FillRs read and
    ''' write only Rows(0). It is Nothing until the first of those calls and keeps its last contents
    ''' between calls, so a later update writes onto whatever row is still held here.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Expects rsMain to have at least one row. If it is empty, Rows(0) throws and the error is
    ''' rethrown through LANVOVEXError. Only GetRecord calls this, and only after checking the row
    ''' count.
    ''' </summary>
    Private Sub FillProperties()
        Const cProcName As String = "FillProperties"

        Try
            With rsMain
                ' IIf evaluates both arms before choosing, so each column is read twice. The
                ' IsDBNull test is what keeps a null from reaching a typed property, where
                ' converting DBNull.Value to Integer, Decimal or String would throw.
                CustomerCode = IIf(IsDBNull(.Rows(0).Item("CustomerCode")), 0, .Rows(0).Item("CustomerCode"))
                GroupCode = IIf(IsDBNull(.Rows(0).Item("GroupCode")), 0, .Rows(0).Item("GroupCode"))
                FileNo = IIf(IsDBNull(.Rows(0).Item("FileNo")), "", .Rows(0).Item("FileNo"))
                FileLocation = IIf(IsDBNull(.Rows(0).Item("FileLocation")), "", .Rows(0).Item("FileLocation"))
                Class1 = IIf(IsDBNull(.Rows(0).Item("Class")), "", .Rows(0).Item("Class"))
                ProvidentFundNo = IIf(IsDBNull(.Rows(0).Item("ProvidentFundNo")), 0, .Rows(0).Item("ProvidentFundNo"))
                RelativeProvidentFundNo = IIf(IsDBNull(.Rows(0).Item("RelativeProvidentFundNo")), 0, .Rows(0).Item("RelativeProvidentFundNo"))
                DesignationNumber = IIf(IsDBNull(.Rows(0).Item("DesignationNumber")), 0, .Rows(0).Item("DesignationNumber"))
                CompanyName = IIf(IsDBNull(.Rows(0).Item("CompanyName")), "", .Rows(0).Item("CompanyName"))
                ' A null Salary loads as 0, and FillRs writes 0 back as null, so a stored null and
                ' a stored 0 both load as 0 and are both saved back as null.
                Salary = IIf(IsDBNull(.Rows(0).Item("Salary")), 0, .Rows(0).Item("Salary"))
                ITOaNo = IIf(IsDBNull(.Rows(0).Item("ITOaNo")), "", .Rows(0).Item("ITOaNo"))
                SSINumber = IIf(IsDBNull(.Rows(0).Item("SSINumber")), "", .Rows(0).Item("SSINumber"))
                ' Date columns keep DBNull.Value instead of a default date, so after a load each
                ' date property holds either the column's value or DBNull.Value, never Nothing.
                SSIDate = IIf(IsDBNull(.Rows(0).Item("SSIDate")), DBNull.Value, .Rows(0).Item("SSIDate"))
                CSTNumber = IIf(IsDBNull(.Rows(0).Item("CSTNumber")), "", .Rows(0).Item("CSTNumber"))
                CSTDate = IIf(IsDBNull(.Rows(0).Item("CSTDate")), DBNull.Value, .Rows(0).Item("CSTDate"))
                ExciseNumber = IIf(IsDBNull(.Rows(0).Item("ExciseNumber")), "", .Rows(0).Item("ExciseNumber"))
                Exporter = IIf(IsDBNull(.Rows(0).Item("Exporter")), "", .Rows(0).Item("Exporter"))
                CompanyRegistrationNumber = IIf(IsDBNull(.Rows(0).Item("CompanyRegistrationNumber")), "", .Rows(0).Item("CompanyRegistrationNumber"))
                AuthorisedCapital = IIf(IsDBNull(.Rows(0).Item("AuthorisedCapital")), 0, .Rows(0).Item("AuthorisedCapital"))
                PaidUpCapital = IIf(IsDBNull(.Rows(0).Item("PaidUpCapital")), 0, .Rows(0).Item("PaidUpCapital"))
                SebiNumber = IIf(IsDBNull(.Rows(0).Item("SebiNumber")), "", .Rows(0).Item("SebiNumber"))
                SebiDate = IIf(IsDBNull(.Rows(0).Item("SebiDate")), DBNull.Value, .Rows(0).Item("SebiDate"))
                BrokerNumber = IIf(IsDBNull(.Rows(0).Item("BrokerNumber")), "", .Rows(0).Item("BrokerNumber"))
                DrivinglicenceNumber = IIf(IsDBNull(.Rows(0).Item("DrivinglicenceNumber")), "", .Rows(0).Item("DrivinglicenceNumber"))
                Car1 = IIf(IsDBNull(.Rows(0).Item("Car1")), "", .Rows(0).Item("Car1"))
                Car2 = IIf(IsDBNull(.Rows(0).Item("Car2")), "", .Rows(0).Item("Car2"))
                ReferenceDirect = IIf(IsDBNull(.Rows(0).Item("ReferenceDirect")), "", .Rows(0).Item("ReferenceDirect"))
                PropertyNumber = IIf(IsDBNull(.Rows(0).Item("PropertyNumber")), "", .Rows(0).Item("PropertyNumber"))
                PropertyDetails = IIf(IsDBNull(.Rows(0).Item("Property")), "", .Rows(0).Item("Property"))
                Sanction = IIf(IsDBNull(.Rows(0).Item("Sanction")), "", .Rows(0).Item("Sanction"))
                OtherAsset = IIf(IsDBNull(.Rows(0).Item("OtherAsset")), "", .Rows(0).Item("OtherAsset"))
                Remark = IIf(IsDBNull(.Rows(0).Item("Remark")), "", .Rows(0).Item("Remark"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties, writing every property into Rows(0) of rsMain. The table
    ''' must already hold a row, loaded by GetRecord or added by InsertUpdateRecord; with no rows,
    ''' Rows(0) throws and the error is rethrown through LANVOVEXError. Only the in-memory table
    ''' changes here; nothing is stored until dBorrowerMaster.InsertUpdateRecord runs.
    ''' </summary>
    Private Sub FillRs()
        Const cProcName As String = "FillRs"

        Try
            With rsMain
                ' Zero numbers and empty strings are written as null, the counterpart of
                ' FillProperties reading nulls as 0 and "". For example, GroupCode 0 is saved as
                ' DBNull.Value and reloads as 0.
                .Rows(0).Item("CustomerCode") = IIf(CustomerCode = 0, DBNull.Value, CustomerCode)
                .Rows(0).Item("GroupCode") = IIf(GroupCode = 0, DBNull.Value, GroupCode)
                ' In Visual Basic a Nothing string compares equal to "", so a string property that
                ' was never set is also written as null.
                .Rows(0).Item("FileNo") = IIf(FileNo = "", DBNull.Value, FileNo)
                .Rows(0).Item("FileLocation") = IIf(FileLocation = "", DBNull.Value, FileLocation)
                .Rows(0).Item("Class") = IIf(Class1 = "", DBNull.Value, Class1)
                .Rows(0).Item("ProvidentFundNo") = IIf(ProvidentFundNo = 0, DBNull.Value, ProvidentFundNo)
                .Rows(0).Item("RelativeProvidentFundNo") = IIf(RelativeProvidentFundNo = 0, DBNull.Value, RelativeProvidentFundNo)
                .Rows(0).Item("DesignationNumber") = IIf(DesignationNumber = 0, DBNull.Value, DesignationNumber)
                .Rows(0).Item("CompanyName") = IIf(CompanyName = "", DBNull.Value, CompanyName)
                .Rows(0).Item("Salary") = IIf(Salary = 0, DBNull.Value, Salary)
                .Rows(0).Item("ITOaNo") = IIf(ITOaNo = "", DBNull.Value, ITOaNo)
                .Rows(0).Item("SSINumber") = IIf(SSINumber = "", DBNull.Value, SSINumber)
                ' A date left as "", Nothing or DBNull.Value is saved as null, and any other
                ' value is written as it stands.
                .Rows(0).Item("SSIDate") = IIf(IsBlankDate(SSIDate), DBNull.Value, SSIDate)
                .Rows(0).Item("CSTNumber") = IIf(CSTNumber = "", DBNull.Value, CSTNumber)
                .Rows(0).Item("CSTDate") = IIf(IsBlankDate(CSTDate), DBNull.Value, CSTDate)
                .Rows(0).Item("ExciseNumber") = IIf(ExciseNumber = "", DBNull.Value, ExciseNumber)
                .Rows(0).Item("Exporter") = IIf(Exporter = "", DBNull.Value, Exporter)
                .Rows(0).Item("CompanyRegistrationNumber") = IIf(CompanyRegistrationNumber = "", DBNull.Value, CompanyRegistrationNumber)
                .Rows(0).Item("AuthorisedCapital") = IIf(AuthorisedCapital = 0, DBNull.Value, AuthorisedCapital)
                .Rows(0).Item("PaidUpCapital") = IIf(PaidUpCapital = 0, DBNull.Value, PaidUpCapital)
                .Rows(0).Item("SebiNumber") = IIf(SebiNumber = "", DBNull.Value, SebiNumber)
                .Rows(0).Item("SebiDate") = IIf(IsBlankDate(SebiDate), DBNull.Value, SebiDate)
                .Rows(0).Item("BrokerNumber") = IIf(BrokerNumber = "", DBNull.Value, BrokerNumber)
                .Rows(0).Item("DrivinglicenceNumber") = IIf(DrivinglicenceNumber = "", DBNull.Value, DrivinglicenceNumber)
                .Rows(0).Item("Car1") = IIf(Car1 = "", DBNull.Value, Car1)
                .Rows(0).Item("Car2") = IIf(Car2 = "", DBNull.Value, Car2)
                .Rows(0).Item("ReferenceDirect") = IIf(ReferenceDirect = "", DBNull.Value, ReferenceDirect)
                .Rows(0).Item("PropertyNumber") = IIf(PropertyNumber = "", DBNull.Value, PropertyNumber)
                .Rows(0).Item("Property") = IIf(PropertyDetails = "", DBNull.Value, PropertyDetails)
                .Rows(0).Item("Sanction") = IIf(Sanction = "", DBNull.Value, Sanction)
                .Rows(0).Item("OtherAsset") = IIf(OtherAsset = "", DBNull.Value, OtherAsset)
                .Rows(0).Item("Remark") = IIf(Remark = "", DBNull.Value, Remark)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for Nothing, DBNull.Value or an empty string; OrElse stops early, so CStr runs
    ''' only on a String. Any other value is not blank: "" gives True, while " " and a Date give
    ''' False.
    ''' </summary>
    Private Function IsBlankDate(ByVal value As Object) As Boolean
        Return value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso CStr(value) = "")
    End Function

    ''' <summary>
    ''' Loads the record for CustomerID into rsMain. When a row comes back, it copies that row into
    ''' the properties and returns True. With no rows it returns the Boolean default False and
    ''' leaves the properties as they were, but rsMain is still replaced by the empty table.
    ''' CustomerID is passed ByRef but is not changed here.
    ''' </summary>
    Public Function GetRecord(ByRef CustomerID As Integer) As Boolean
        Dim lDBConfig As dBorrowerMaster

        Const cProcName As String = "GetRecord"

        Try
            lDBConfig = New dBorrowerMaster
            ' Both calls to dBorrowerMaster.GetRecord in this class pass an empty string as the
            ' second argument.
            rsMain = lDBConfig.GetRecord(CustomerID, "")

            ' Rows after the first are ignored; only Rows(0) reaches the properties.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            ' Reached only when no row was found, because the found path leaves through Exit
            ' Function.
            lDBConfig = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values through dBorrowerMaster and returns its result. An insert
    ''' builds a fresh one-row table; any other mode writes onto the row already in rsMain, loading
    ''' it first if rsMain is Nothing. For an update, call GetRecord first and set the properties
    ''' afterwards, because the load step below copies the stored row over the properties.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lDB As dBorrowerMaster
        Dim lNewRow As DataRow
        Dim lResult As Boolean

        Const cProcName As String = "InsertUpdateRecord"

        Try
            lDB = New dBorrowerMaster

            ' Runs only for a non-insert when no table is held yet. GetRecord replaces this New
            ' DataTable with its own result, and its FillProperties call overwrites every property
            ' with the stored values for CustomerCode. If no row is found, rsMain stays empty and
            ' FillRs then throws on Rows(0).
            If rsMain Is Nothing AndAlso UpdateMode <> DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(CustomerCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads the table so NewRow gets the right columns, without touching the
                ' current property values, and drops any loaded rows.
                rsMain = lDB.GetRecord(CustomerCode, "")
                ' DataTable.Clear removes the rows outright rather than marking them deleted, so
                ' the table passed to the save holds only the new row, whose RowState is Added.
                rsMain.Clear()

                lNewRow = rsMain.NewRow
                ' The new row is the only row, so it is Rows(0), the row FillRs fills.
                rsMain.Rows.Add(lNewRow)
            End If

            ' For an update, FillRs changes the loaded row's values in place; for an insert, it
            ' fills the row just added. In both cases zeros and empty strings become nulls.
            Call FillRs()
            ' The whole table goes to dBorrowerMaster, and its Boolean result is returned
            ' unchanged.
            lResult = lDB.InsertUpdateRecord(rsMain)

            lDB = Nothing

            Return lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, gModuleName)
        End Try
    End Function

End Class
