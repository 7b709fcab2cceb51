' Keeps one account-opening signatory record (name, three address lines, date of birth, location
' codes, PIN code and email address) in private fields and moves it to and from a single-row
' DataTable supplied by CBSData.dAccountOpeningSignatories. A record is found by two keys, RefAuto
' and Auto. GetRecordByAuto loads the row into rsMain and copies it into the fields through
' FillProperties. InsertUpdateRecord writes the fields back through FillRS, saves the table
' through the data layer, then re-reads the row. Empty text and zero codes are stored as database
' nulls and read back as "" and 0. GetListByRefAuto and RemoveListByRefAuto act on every row
' sharing a RefAuto through the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bAccountOpeningSignatories
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError so wrapped exceptions identify this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountOpeningSignatories"

    ''' <summary>
    ''' Auto and RefAuto together identify the row that GetRecordByAuto looks up.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarRefAuto As Integer
    Private mvarTitle As String
    Private mvarFirstName As String
    Private mvarMiddleName As String
    Private mvarSurname As String
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarAddress3 As String
    ''' <summary>
    ''' Converted to and from the column only through GetDateFromDB and GetDateForDB, so how an
    ''' empty date is stored depends on those helpers, not on this class.
    ''' </summary>
    Private mvarDateOfBirth As Date
    ''' <summary>
    ''' The four codes treat 0 as "not set": FillRS writes 0 as DBNull and FillProperties reads
    ''' DBNull back as 0, so a real code of 0 cannot be stored.
    ''' </summary>
    Private mvarCountryCode As Integer
    Private mvarStateCode As Integer
    Private mvarCityCode As Integer
    Private mvarPinCode As Integer
    Private mvarEmailAddress As String

    ''' <summary>
    ''' Working table shared by FillProperties and FillRS, of which only row 0 is used. An update
    ''' reuses it, so a signatory must first be loaded by a GetRecordByAuto that found a row;
    ''' otherwise row 0 does not exist and FillRS throws.
    ''' </summary>
    Private rsMain As DataTable
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property RefAuto() As Integer
        Get
            RefAuto = mvarRefAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRefAuto = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Title = mvarTitle
        End Get
        Set(ByVal Value As String)
            mvarTitle = Value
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
    Public Property Surname() As String
        Get
            Surname = mvarSurname
        End Get
        Set(ByVal Value As String)
            mvarSurname = Value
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
    Public Property DateOfBirth() As Date
        Get
            DateOfBirth = mvarDateOfBirth
        End Get
        Set(ByVal Value As Date)
            mvarDateOfBirth = Value
        End Set
    End Property
    Public Property CountryCode() As Integer
        Get
            CountryCode = mvarCountryCode
        End Get
        Set(ByVal Value As Integer)
            mvarCountryCode = Value
        End Set
    End Property
    Public Property StateCode() As Integer
        Get
            StateCode = mvarStateCode
        End Get
        Set(ByVal Value As Integer)
            mvarStateCode = Value
        End Set
    End Property
    Public Property CityCode() As Integer
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Integer)
            mvarCityCode = Value
        End Set
    End Property
    Public Property PinCode() As Integer
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal Value As Integer)
            mvarPinCode = Value
        End Set
    End Property
    Public Property EmailAddress() As String
        Get
            EmailAddress = mvarEmailAddress
        End Get
        Set(ByVal Value As String)
            mvarEmailAddress = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 into the fields. Text columns that are null become "" and code columns that are
    ''' null become 0; Auto and RefAuto are converted with no null check, so a null key fails here.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                mvarAuto = .Item("Auto")
                mvarRefAuto = .Item("RefAuto")
                mvarTitle = IIf(IsDBNull(.Item("Title")), "", .Item("Title"))
                mvarFirstName = IIf(IsDBNull(.Item("FirstName")), "", .Item("FirstName"))
                mvarMiddleName = IIf(IsDBNull(.Item("MiddleName")), "", .Item("MiddleName"))
                mvarSurname = IIf(IsDBNull(.Item("Surname")), "", .Item("Surname"))
                mvarAddress1 = IIf(IsDBNull(.Item("Address1")), "", .Item("Address1"))
                mvarAddress2 = IIf(IsDBNull(.Item("Address2")), "", .Item("Address2"))
                mvarAddress3 = IIf(IsDBNull(.Item("Address3")), "", .Item("Address3"))
                ' The date goes through the shared helper instead of an IIf null test like the
                ' other columns.
                mvarDateOfBirth = GetDateFromDB(.Item("DateOfBirth"))
                ' With Option Strict Off, the Object returned by IIf is converted to Integer
                ' implicitly; a non-numeric value in the column would throw here.
                mvarCountryCode = IIf(IsDBNull(.Item("CountryCode")), 0, .Item("CountryCode"))
                mvarStateCode = IIf(IsDBNull(.Item("StateCode")), 0, .Item("StateCode"))
                mvarCityCode = IIf(IsDBNull(.Item("CityCode")), 0, .Item("CityCode"))
                mvarPinCode = IIf(IsDBNull(.Item("PinCode")), 0, .Item("PinCode"))
                mvarEmailAddress = IIf(IsDBNull(.Item("EmailAddress")), "", .Item("EmailAddress"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties. Each "" and each 0 code becomes DBNull; for example, PinCode 0 is
    ''' saved as null and comes back as 0 after a reload, and an empty MiddleName is saved as null
    ''' and comes back as "".
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain.Rows(0)
                .Item("Auto") = mvarAuto
                .Item("RefAuto") = mvarRefAuto
                .Item("Title") = IIf(mvarTitle = "", DBNull.Value, mvarTitle)
                .Item("FirstName") = IIf(mvarFirstName = "", DBNull.Value, mvarFirstName)
                .Item("MiddleName") = IIf(mvarMiddleName = "", DBNull.Value, mvarMiddleName)
                .Item("Surname") = IIf(mvarSurname = "", DBNull.Value, mvarSurname)
                .Item("Address1") = IIf(mvarAddress1 = "", DBNull.Value, mvarAddress1)
                .Item("Address2") = IIf(mvarAddress2 = "", DBNull.Value, mvarAddress2)
                .Item("Address3") = IIf(mvarAddress3 = "", DBNull.Value, mvarAddress3)
                .Item("DateOfBirth") = GetDateForDB(mvarDateOfBirth)
                .Item("CountryCode") = IIf(mvarCountryCode = 0, DBNull.Value, mvarCountryCode)
                .Item("StateCode") = IIf(mvarStateCode = 0, DBNull.Value, mvarStateCode)
                .Item("CityCode") = IIf(mvarCityCode = 0, DBNull.Value, mvarCityCode)
                .Item("PinCode") = IIf(mvarPinCode = 0, DBNull.Value, mvarPinCode)
                .Item("EmailAddress") = IIf(mvarEmailAddress = "", DBNull.Value, mvarEmailAddress)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Both keys are passed to the data layer. When no row matches, it returns False and keeps the
    ''' old field values, but rsMain still becomes the empty result.
    ''' </summary>
    Public Function GetRecordByAuto(pRefAuto As Integer, pAutoNo As Integer) As Boolean
        GetRecordByAuto = False
        Dim dData As CBSData.dAccountOpeningSignatories
        Try
            dData = New CBSData.dAccountOpeningSignatories
            rsMain = dData.GetRecordByAuto(pRefAuto, pAutoNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Chooses between a new row and the row last loaded. Insert mode, or no prior load, starts a
    ''' new row; any other mode overwrites row 0 of rsMain. UpdateMode is ByRef but is never
    ''' changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dData As CBSData.dAccountOpeningSignatories
        Dim mResult As Boolean
        Try
            dData = New CBSData.dAccountOpeningSignatories
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Asks the data layer for keys -1, -1 so that rsMain gets the table's columns,
                ' then adds one blank row for FillRS. This call replaces the New DataTable created
                ' just before it.
                GetRecordByAuto(-1, -1)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' The fields must be written into the row before the save, because the data layer
            ' receives only the table and not this object.
            FillRS()
            mResult = dData.InsertUpdateRecord(rsMain)
            ' Reads the saved row back, so the fields reflect the row as the data layer left it,
            ' not just the values the caller set.
            FillProperties()
            InsertUpdateRecord = mResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Acts on RefAuto alone and returns the data layer's result as given; this object's fields and
    ''' rsMain are left unchanged.
    ''' </summary>
    Public Function RemoveListByRefAuto(ByVal pRefAuto As Integer) As Boolean
        Try
            Dim dData As New CBSData.dAccountOpeningSignatories
            RemoveListByRefAuto = dData.RemoveListByRefAuto(pRefAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveListByRefAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table directly, without going through rsMain or the fields, so it
    ''' does not disturb a loaded record.
    ''' </summary>
    Public Function GetListByRefAuto(ByVal pRefAuto As Integer) As DataTable
        Try
            Dim dData As New CBSData.dAccountOpeningSignatories
            GetListByRefAuto = dData.GetListByRefAuto(pRefAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByRefAuto", gModuleName)
        End Try
    End Function

End Class
