' Holds one beneficiary record as a set of properties and moves it between those properties and a
' DataTable supplied by dTCBeneficiaryMaster. GetRecord loads the table into rsMain and, when a
' row comes back, FillProperties copies that first row into the fields. InsertUpdateRecord
' prepares rsMain, then FillRS copies the fields into the first row before the table goes back to
' the data layer. In both directions, empty strings and some zero integers stand for DBNull. Every
' method catches its own exceptions and rethrows them through LANVOVEXError with its method name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bTCBeneficiaryMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Identifies this class as the source module in every error rethrown through LANVOVEXError.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTCBeneficiaryMaster"

    ''' <summary>
    ''' BranchCode is written to the row exactly as set, zero included; a DBNull BranchCode read
    ''' from the row becomes 0.
    ''' </summary>
    Private mvarBranchCode As Integer 

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' GetRecord does not set this from pCode; it is set from the loaded row by FillProperties and
    ''' again from the saved row at the end of InsertUpdateRecord.
    ''' </summary>
    Private mvarCode As Integer 

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Title, like the other string fields, round-trips an empty string as DBNull: FillRS stores ""
    ''' as DBNull and FillProperties reads DBNull back as "", so an empty value and a null column
    ''' look the same here.
    ''' </summary>
    Private mvarTitle As String 

    Public Property Title() As String
        Get
            Title = mvarTitle
        End Get
        Set(ByVal Value As String)
            mvarTitle = Value
        End Set
    End Property

    Private mvarFirstName As String 

    Public Property FirstName() As String
        Get
            FirstName = mvarFirstName
        End Get
        Set(ByVal Value As String)
            mvarFirstName = Value
        End Set
    End Property

    Private mvarMiddleName As String 

    Public Property MiddleName() As String
        Get
            MiddleName = mvarMiddleName
        End Get
        Set(ByVal Value As String)
            mvarMiddleName = Value
        End Set
    End Property

    Private mvarLastName As String 

    Public Property LastName() As String
        Get
            LastName = mvarLastName
        End Get
        Set(ByVal Value As String)
            mvarLastName = Value
        End Set
    End Property

    Private mvarFatherName As String 

    Public Property FatherName() As String
        Get
            FatherName = mvarFatherName
        End Get
        Set(ByVal Value As String)
            mvarFatherName = Value
        End Set
    End Property

    Private mvarGrandFatherName As String 

    Public Property GrandFatherName() As String
        Get
            GrandFatherName = mvarGrandFatherName
        End Get
        Set(ByVal Value As String)
            mvarGrandFatherName = Value
        End Set
    End Property

    Private mvarSex As String 

    Public Property Sex() As String
        Get
            Sex = mvarSex
        End Get
        Set(ByVal Value As String)
            mvarSex = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero means no value: FillRS stores 0 as DBNull and FillProperties turns DBNull back into 0,
    ''' so a real code of 0 cannot be saved.
    ''' </summary>
    Private mvarNationality As Integer 

    Public Property Nationality() As Integer
        Get
            Nationality = mvarNationality
        End Get
        Set(ByVal Value As Integer)
            mvarNationality = Value
        End Set
    End Property

    Private mvarPassportno As String 

    Public Property Passportno() As String
        Get
            Passportno = mvarPassportno
        End Get
        Set(ByVal Value As String)
            mvarPassportno = Value
        End Set
    End Property

    Private mvarPassportIssuePlace As String 

    Public Property PassportIssuePlace() As String
        Get
            PassportIssuePlace = mvarPassportIssuePlace
        End Get
        Set(ByVal Value As String)
            mvarPassportIssuePlace = Value
        End Set
    End Property

    ''' <summary>
    ''' Dates are never compared with a default here; both directions go through GetDateForDB and
    ''' GetDateFromDB, so any null handling for PassportIssueDate and PassportExpiryDate lives in
    ''' those helpers.
    ''' </summary>
    Private mvarPassportIssueDate As Date 

    Public Property PassportIssueDate() As Date
        Get
            PassportIssueDate = mvarPassportIssueDate
        End Get
        Set(ByVal Value As Date)
            mvarPassportIssueDate = Value
        End Set
    End Property

    Private mvarPassportExpiryDate As Date 

    Public Property PassportExpiryDate() As Date
        Get
            PassportExpiryDate = mvarPassportExpiryDate
        End Get
        Set(ByVal Value As Date)
            mvarPassportExpiryDate = Value
        End Set
    End Property

    Private mvarEmployerName As String 

    Public Property EmployerName() As String
        Get
            EmployerName = mvarEmployerName
        End Get
        Set(ByVal Value As String)
            mvarEmployerName = Value
        End Set
    End Property

    Private mvarResAddress1 As String 

    Public Property ResAddress1() As String
        Get
            ResAddress1 = mvarResAddress1
        End Get
        Set(ByVal Value As String)
            mvarResAddress1 = Value
        End Set
    End Property

    Private mvarResAddress2 As String 

    Public Property ResAddress2() As String
        Get
            ResAddress2 = mvarResAddress2
        End Get
        Set(ByVal Value As String)
            mvarResAddress2 = Value
        End Set
    End Property

    Private mvarResAddress3 As String 

    Public Property ResAddress3() As String
        Get
            ResAddress3 = mvarResAddress3
        End Get
        Set(ByVal Value As String)
            mvarResAddress3 = Value
        End Set
    End Property

    Private mvarResCity As String 

    Public Property ResCity() As String
        Get
            ResCity = mvarResCity
        End Get
        Set(ByVal Value As String)
            mvarResCity = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same zero-as-DBNull rule as Nationality.
    ''' </summary>
    Private mvarResCityCode As Integer 

    Public Property ResCityCode() As Integer
        Get
            ResCityCode = mvarResCityCode
        End Get
        Set(ByVal Value As Integer)
            mvarResCityCode = Value
        End Set
    End Property

    Private mvarResPinCode As Integer 

    Public Property ResPinCode() As Integer
        Get
            ResPinCode = mvarResPinCode
        End Get
        Set(ByVal Value As Integer)
            mvarResPinCode = Value
        End Set
    End Property

    Private mvarResPhone1 As String 

    Public Property ResPhone1() As String
        Get
            ResPhone1 = mvarResPhone1
        End Get
        Set(ByVal Value As String)
            mvarResPhone1 = Value
        End Set
    End Property

    Private mvarResPhone2 As String 

    Public Property ResPhone2() As String
        Get
            ResPhone2 = mvarResPhone2
        End Get
        Set(ByVal Value As String)
            mvarResPhone2 = Value
        End Set
    End Property

    Private mvarOffPhone1 As String 

    Public Property OffPhone1() As String
        Get
            OffPhone1 = mvarOffPhone1
        End Get
        Set(ByVal Value As String)
            mvarOffPhone1 = Value
        End Set
    End Property

    Private mvarOffPhone2 As String 

    Public Property OffPhone2() As String
        Get
            OffPhone2 = mvarOffPhone2
        End Get
        Set(ByVal Value As String)
            mvarOffPhone2 = Value
        End Set
    End Property

    Private mvarCellPhone As String 

    Public Property CellPhone() As String
        Get
            CellPhone = mvarCellPhone
        End Get
        Set(ByVal Value As String)
            mvarCellPhone = Value
        End Set
    End Property

    Private mvarFax As String 

    Public Property Fax() As String
        Get
            Fax = mvarFax
        End Get
        Set(ByVal Value As String)
            mvarFax = Value
        End Set
    End Property

    Private mvarEmail As String 

    Public Property Email() As String
        Get
            Email = mvarEmail
        End Get
        Set(ByVal Value As String)
            mvarEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike Nationality and ResCityCode, Status and Opr are written even when zero, so 0 reaches
    ''' the row as 0 rather than DBNull.
    ''' </summary>
    Private mvarStatus As Integer 

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Private mvarOpr As Integer 

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property


    ''' <summary>
    ''' Shared working table for every method in the class: GetRecord replaces it, FillProperties
    ''' reads its first row, FillRS writes its first row and InsertUpdateRecord hands it to the data
    ''' layer. It is Nothing until GetRecord or InsertUpdateRecord first runs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Copies every persisted field into rsMain.Rows(0), turning empty strings and zero codes into
    ''' DBNull so the row holds nulls rather than blanks.
    ''' </summary>
    Private Sub FillRS()
        Try

            ' Throws, wrapped by LANVOVEXError, if rsMain holds no rows. An update therefore needs an
            ' earlier GetRecord that found a record.
            With rsMain.Rows(0)
                .Item("BranchCode") = mvarBranchCode
                .Item("Code") = mvarCode
                ' IIf evaluates both arms and returns Object, which the Item setter accepts; for
                ' example, Title = "" stores DBNull and Title = "Mr" stores "Mr".
                .Item("Title") = IIf(mvarTitle = "", System.DBNull.Value, mvarTitle)
                .Item("FirstName") = IIf(mvarFirstName = "", System.DBNull.Value, mvarFirstName)
                .Item("MiddleName") = IIf(mvarMiddleName = "", System.DBNull.Value, mvarMiddleName)
                .Item("LastName") = IIf(mvarLastName = "", System.DBNull.Value, mvarLastName)
                .Item("FatherName") = IIf(mvarFatherName = "", System.DBNull.Value, mvarFatherName)
                .Item("GrandFatherName") = IIf(mvarGrandFatherName = "", System.DBNull.Value, mvarGrandFatherName)
                .Item("Sex") = IIf(mvarSex = "", System.DBNull.Value, mvarSex)
                .Item("Nationality") = IIf(mvarNationality = 0, System.DBNull.Value, mvarNationality)
                .Item("Passportno") = IIf(mvarPassportno = "", System.DBNull.Value, mvarPassportno)
                .Item("PassportIssuePlace") = IIf(mvarPassportIssuePlace = "", System.DBNull.Value, mvarPassportIssuePlace)
                ' The date helpers decide what value the row gets for each date, so FillRS applies
                ' no empty-value test of its own here.
                .Item("PassportIssueDate") = GetDateForDB(mvarPassportIssueDate)
                .Item("PassportExpiryDate") = GetDateForDB(mvarPassportExpiryDate)
                .Item("EmployerName") = IIf(mvarEmployerName = "", System.DBNull.Value, mvarEmployerName)
                .Item("ResAddress1") = IIf(mvarResAddress1 = "", System.DBNull.Value, mvarResAddress1)
                .Item("ResAddress2") = IIf(mvarResAddress2 = "", System.DBNull.Value, mvarResAddress2)
                .Item("ResAddress3") = IIf(mvarResAddress3 = "", System.DBNull.Value, mvarResAddress3)
                .Item("ResCity") = IIf(mvarResCity = "", System.DBNull.Value, mvarResCity)
                .Item("ResCityCode") = IIf(mvarResCityCode = 0, System.DBNull.Value, mvarResCityCode)
                .Item("ResPhone1") = IIf(mvarResPhone1 = "", System.DBNull.Value, mvarResPhone1)
                .Item("ResPhone2") = IIf(mvarResPhone2 = "", System.DBNull.Value, mvarResPhone2)
                .Item("OffPhone1") = IIf(mvarOffPhone1 = "", System.DBNull.Value, mvarOffPhone1)
                .Item("OffPhone2") = IIf(mvarOffPhone2 = "", System.DBNull.Value, mvarOffPhone2)
                .Item("CellPhone") = IIf(mvarCellPhone = "", System.DBNull.Value, mvarCellPhone)
                .Item("Fax") = IIf(mvarFax = "", System.DBNull.Value, mvarFax)
                .Item("Email") = IIf(mvarEmail = "", System.DBNull.Value, mvarEmail)
                ' Status and Opr skip the DBNull mapping and are written as-is.
                .Item("Status") = mvarStatus
                .Item("Opr") = mvarOpr
            End With
        Catch ex As Exception
            ' Any failure, including a missing column name, is rethrown wrapped with "FillRS" and
            ' the module name.
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillRS: copies rsMain.Rows(0) into the fields, with DBNull becoming 0 for integers
    ''' and "" for strings. It needs at least one row in rsMain, which GetRecord checks before
    ''' calling it.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain.Rows(0)
                ' With Option Strict Off, the Object returned by IIf is converted implicitly to
                ' the field's type; a column value that cannot convert raises an error that the
                ' Catch below wraps.
                mvarBranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                mvarCode = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
                mvarTitle = IIf(IsDBNull(.Item("Title")), "", .Item("Title"))
                mvarFirstName = IIf(IsDBNull(.Item("FirstName")), "", .Item("FirstName"))
                mvarMiddleName = IIf(IsDBNull(.Item("MiddleName")), "", .Item("MiddleName"))
                mvarLastName = IIf(IsDBNull(.Item("LastName")), "", .Item("LastName"))
                mvarFatherName = IIf(IsDBNull(.Item("FatherName")), "", .Item("FatherName"))
                mvarGrandFatherName = IIf(IsDBNull(.Item("GrandFatherName")), "", .Item("GrandFatherName"))
                mvarSex = IIf(IsDBNull(.Item("Sex")), "", .Item("Sex"))
                mvarNationality = IIf(IsDBNull(.Item("Nationality")), 0, .Item("Nationality"))
                mvarPassportno = IIf(IsDBNull(.Item("Passportno")), "", .Item("Passportno"))
                mvarPassportIssuePlace = IIf(IsDBNull(.Item("PassportIssuePlace")), "", .Item("PassportIssuePlace"))
                ' The date fields get whatever GetDateFromDB returns, including for a DBNull
                ' column.
                mvarPassportIssueDate = GetDateFromDB(.Item("PassportIssueDate"))
                mvarPassportExpiryDate = GetDateFromDB(.Item("PassportExpiryDate"))
                mvarEmployerName = IIf(IsDBNull(.Item("EmployerName")), "", .Item("EmployerName"))
                mvarResAddress1 = IIf(IsDBNull(.Item("ResAddress1")), "", .Item("ResAddress1"))
                mvarResAddress2 = IIf(IsDBNull(.Item("ResAddress2")), "", .Item("ResAddress2"))
                mvarResAddress3 = IIf(IsDBNull(.Item("ResAddress3")), "", .Item("ResAddress3"))
                mvarResCity = IIf(IsDBNull(.Item("ResCity")), "", .Item("ResCity"))
                mvarResCityCode = IIf(IsDBNull(.Item("ResCityCode")), 0, .Item("ResCityCode"))
                mvarResPhone1 = IIf(IsDBNull(.Item("ResPhone1")), "", .Item("ResPhone1"))
                mvarResPhone2 = IIf(IsDBNull(.Item("ResPhone2")), "", .Item("ResPhone2"))
                mvarOffPhone1 = IIf(IsDBNull(.Item("OffPhone1")), "", .Item("OffPhone1"))
                mvarOffPhone2 = IIf(IsDBNull(.Item("OffPhone2")), "", .Item("OffPhone2"))
                mvarCellPhone = IIf(IsDBNull(.Item("CellPhone")), "", .Item("CellPhone"))
                mvarFax = IIf(IsDBNull(.Item("Fax")), "", .Item("Fax"))
                mvarEmail = IIf(IsDBNull(.Item("Email")), "", .Item("Email"))
                mvarStatus = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                mvarOpr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the data layer for the record matching pCode, keeps the returned table in rsMain and
    ''' fills the properties from its first row. Returns True only when at least one row came back.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Dim objData As dTCBeneficiaryMaster
        Try
            objData = New dTCBeneficiaryMaster
            rsMain = objData.GetRecord(pCode)

            ' With no rows the function keeps its default False and the fields keep their earlier
            ' values, but rsMain has still been replaced by the empty table; an update on this
            ' object would then fail inside FillRS.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' The data object is released whether the lookup succeeded or threw.
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current field values through the data layer and returns that layer's result. In
    ''' Insert mode, or before any record has been loaded, it first rebuilds rsMain and appends a
    ''' new row; otherwise it overwrites the row loaded by the last GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dTCBeneficiaryMaster
        Dim rsNew As DataRow
        Try
            objData = New dTCBeneficiaryMaster

            ' The non-short-circuiting Or evaluates both tests, which is harmless here because
            ' neither can throw. An update with rsMain still Nothing is therefore treated as an
            ' insert.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The return value is ignored; the call is made for its effect of replacing rsMain
                ' with the table the data layer returns for code -1.
                GetRecord(-1)
                ' NewRow gives a row shaped like rsMain's columns; adding it to Rows makes it the
                ' row FillRS writes when the table from GetRecord(-1) held no rows.
                rsNew = rsMain.NewRow
                rsMain.Rows.Add(rsNew)
            End If

            ' FillRS always targets Rows(0), so for an update the row loaded by GetRecord is
            ' overwritten, Code included; changing Code before updating therefore writes the new
            ' Code into that row.
            FillRS()
            ' The Boolean result comes straight from the data layer; this class adds no check of
            ' its own.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Copies Code back from the first row after the save, so the Code property matches
            ' whatever the row holds once the data layer returns, whether the call inserted or
            ' updated.
            mvarCode = rsMain.Rows(0).Item("Code")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ' The data object is released whether or not the save threw; rsMain stays in place for
            ' later calls.
            objData = Nothing
        End Try
    End Function

End Class
