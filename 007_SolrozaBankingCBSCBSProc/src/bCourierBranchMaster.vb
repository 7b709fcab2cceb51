' A business object for one courier branch record, moving its fields between typed properties and
' a one-row DataTable (rsMain) from dCourierBranchMaster. GetRecord loads a table and copies its
' first row into the properties through FillProperties. InsertUpdateRecord works the other way:
' FillRs copies the properties into that row, the table goes to the data layer, and FillProperties
' then refreshes the properties from the saved row. An update therefore needs an earlier
' successful GetRecord, while an insert loads its own table first. The list and numbering calls
' pass straight through to the data layer, and every failure is rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bCourierBranchMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name so wrapped errors show which class and method
    ''' failed.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCourierBranchMaster"
    ' local variable(s) to hold property value(s)
    Private mvarBrCode As Integer 'local copy
    Private mvarCode As Integer 'local copy
    Private mvarBranchName As String 'local copy
    ''' <summary>
    ''' Kept as Integer even though BranchType is a String property, so the setter's CInt decides
    ''' which text is accepted.
    ''' </summary>
    Private mvarBranchType As Integer
    Private mvarAdd1 As String 'local copy
    Private mvarAdd2 As String 'local copy
    Private mvarAdd3 As String 'local copy
    Private mvarCity As String 'local copy
    Private mvarPin As String 'local copy
    Private mvarPhone1 As String 'local copy
    Private mvarPhone2 As String 'local copy
    Private mvarFax As String 'local copy
    Private mvarMobile As String 'local copy
    Private mvarEMail As String 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarStatus As Integer
    ''' <summary>
    ''' Typed Object so it holds whatever GetDateForDB returns, with no conversion here; CorrDate
    ''' works the same way.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarCorrOpr As Integer 'local copy
    Private mvarCorrNode As Integer 'local copy
    Private mvarCorrDate As Object 'local copy

    ''' <summary>
    ''' The table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; both fill
    ''' methods read or write only Rows(0), so any other rows are ignored.
    ''' </summary>
    Private rsMain As Data.DataTable

    Public Property BrCode As Integer
        Get
            BrCode = mvarBrCode
        End Get
        Set(ByVal value As Integer)
            mvarBrCode = value
        End Set
    End Property

    Public Property Code As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property

    Public Property BranchName As String
        Get
            BranchName = mvarBranchName
        End Get
        Set(ByVal value As String)
            mvarBranchName = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Integer field as text: setting "7" stores 7 and reading gives back "7", and a
    ''' value CInt cannot convert throws InvalidCastException.
    ''' </summary>
    Public Property BranchType() As String
        Get
            Return CStr(mvarBranchType)
        End Get
        Set(ByVal value As String)
            mvarBranchType = CInt(value)
        End Set
    End Property

    Public Property Add1 As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal value As String)
            mvarAdd1 = value
        End Set
    End Property

    Public Property Add2 As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal value As String)
            mvarAdd2 = value
        End Set
    End Property

    Public Property Add3 As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal value As String)
            mvarAdd3 = value
        End Set
    End Property

    Public Property City As String
        Get
            City = mvarCity
        End Get
        Set(ByVal value As String)
            mvarCity = value
        End Set
    End Property

    Public Property Pin As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal value As String)
            mvarPin = value
        End Set
    End Property

    Public Property Phone1 As String
        Get
            Phone1 = mvarPhone1
        End Get
        Set(ByVal value As String)
            mvarPhone1 = value
        End Set
    End Property

    Public Property Phone2 As String
        Get
            Phone2 = mvarPhone2
        End Get
        Set(ByVal value As String)
            mvarPhone2 = value
        End Set
    End Property

    Public Property Fax As String
        Get
            Fax = mvarFax
        End Get
        Set(ByVal value As String)
            mvarFax = value
        End Set
    End Property

    Public Property Mobile As String
        Get
            Mobile = mvarMobile
        End Get
        Set(ByVal value As String)
            mvarMobile = value
        End Set
    End Property

    Public Property EMail As String
        Get
            EMail = mvarEMail
        End Get
        Set(ByVal value As String)
            mvarEMail = value
        End Set
    End Property

    Public Property EntryOpr As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property

    Public Property EntryNode As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property EntryDate As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property CorrOpr As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal value As Integer)
            mvarCorrOpr = value
        End Set
    End Property

    Public Property CorrNode As Integer
        Get
            CorrNode = mvarCorrNode
        End Get
        Set(ByVal value As Integer)
            mvarCorrNode = value
        End Set
    End Property

    Public Property CorrDate As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal value As Object)
            mvarCorrDate = value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to hold at least one row, because Rows(0) on an empty table throws and the
    ''' error comes back wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                ' DBNull becomes 0 for numeric columns and "" for text columns, so after a load no
                ' property except the two dates is left holding DBNull.
                BrCode = IIf(IsDBNull(.Rows(0)("BrCode")), 0, .Rows(0)("BrCode"))
                Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
                BranchName = IIf(IsDBNull(.Rows(0)("BranchName")), "", .Rows(0)("BranchName"))
                ' The 0 or the column value reaches the String setter as text and is parsed back
                ' by CInt, so a non-numeric value in this column fails the whole load.
                BranchType = IIf(IsDBNull(.Rows(0)("BranchType")), 0, .Rows(0)("BranchType"))
                Add1 = IIf(IsDBNull(.Rows(0)("Add1")), "", .Rows(0)("Add1"))
                Add2 = IIf(IsDBNull(.Rows(0)("Add2")), "", .Rows(0)("Add2"))
                Add3 = IIf(IsDBNull(.Rows(0)("Add3")), "", .Rows(0)("Add3"))
                City = IIf(IsDBNull(.Rows(0)("City")), "", .Rows(0)("City"))
                Pin = IIf(IsDBNull(.Rows(0)("Pin")), "", .Rows(0)("Pin"))
                Phone1 = IIf(IsDBNull(.Rows(0)("Phone1")), "", .Rows(0)("Phone1"))
                Phone2 = IIf(IsDBNull(.Rows(0)("Phone2")), "", .Rows(0)("Phone2"))
                Fax = IIf(IsDBNull(.Rows(0)("Fax")), "", .Rows(0)("Fax"))
                Mobile = IIf(IsDBNull(.Rows(0)("Mobile")), "", .Rows(0)("Mobile"))
                EMail = IIf(IsDBNull(.Rows(0)("EMail")), "", .Rows(0)("EMail"))
                EntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                ' Dates go through GetDateForDB instead of the IIf default used for the other
                ' columns.
                EntryDate = GetDateForDB(.Rows(0)("EntryDate"))
                CorrOpr = IIf(IsDBNull(.Rows(0)("CorrOpr")), 0, .Rows(0)("CorrOpr"))
                CorrNode = IIf(IsDBNull(.Rows(0)("CorrNode")), 0, .Rows(0)("CorrNode"))
                CorrDate = GetDateForDB(.Rows(0)("CorrDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only into Rows(0), so the caller must make sure the row to be saved is at index 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Both IIf branches give the same value, so each column gets the property value as
                ' it is, and an empty string is stored as "" and not as DBNull.
                .Rows(0)("BrCode") = IIf(BrCode = 0, 0, BrCode)
                .Rows(0)("Code") = IIf(Code = 0, 0, Code)
                .Rows(0)("BranchName") = IIf(BranchName = "", "", BranchName)
                ' BranchType is compared and stored in its String form, e.g. "4", and the DataRow
                ' converts it to the column's type.
                .Rows(0)("BranchType") = IIf(BranchType = 0, 0, BranchType)
                .Rows(0)("Add1") = IIf(Add1 = "", "", Add1)
                .Rows(0)("Add2") = IIf(Add2 = "", "", Add2)
                .Rows(0)("Add3") = IIf(Add3 = "", "", Add3)
                .Rows(0)("City") = IIf(City = "", "", City)
                .Rows(0)("Pin") = IIf(Pin = "", "", Pin)
                .Rows(0)("Phone1") = IIf(Phone1 = "", "", Phone1)
                .Rows(0)("Phone2") = IIf(Phone2 = "", "", Phone2)
                .Rows(0)("Fax") = IIf(Fax = "", "", Fax)
                .Rows(0)("Mobile") = IIf(Mobile = "", "", Mobile)
                .Rows(0)("EMail") = IIf(EMail = "", "", EMail)
                .Rows(0)("EntryOpr") = IIf(EntryOpr = 0, 0, EntryOpr)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                .Rows(0)("EntryDate") = GetDateForDB(EntryDate)
                .Rows(0)("CorrOpr") = IIf(CorrOpr = 0, 0, CorrOpr)
                .Rows(0)("CorrNode") = IIf(CorrNode = 0, 0, CorrNode)
                .Rows(0)("CorrDate") = GetDateForDB(CorrDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Every failure is rethrown through LANVOVEXError, so callers get the wrapped error and not
    ''' the raw one.
    ''' </summary>
    Public Function GetList() As Data.DataTable
        Dim rsList As New Data.DataTable
        Dim dCourierBranchMaster As dCourierBranchMaster
        Try
            dCourierBranchMaster = New dCourierBranchMaster
            rsList = dCourierBranchMaster.GetList
            Return rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Clearing rsList here does not affect the caller, because the Return has already
            ' captured the table reference.
            rsList = Nothing
            dCourierBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the parameterless overload, but CourierCode is handed to the data layer to
    ''' narrow the list.
    ''' </summary>
    Public Function GetList(ByVal CourierCode As Integer) As Data.DataTable
        Dim rsList As New Data.DataTable
        Dim dCourierBranchMaster As dCourierBranchMaster
        Try
            dCourierBranchMaster = New dCourierBranchMaster
            rsList = dCourierBranchMaster.GetList(CourierCode)
            Return rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsList = Nothing
            dCourierBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the data layer gives back a non-null table with at least one row. In
    ''' every case rsMain is replaced by what came back, which may be Nothing or empty, while on
    ''' False the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pBrCode As Integer, ByVal pCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dCourierBranchMaster As dCourierBranchMaster
        Try
            dCourierBranchMaster = New dCourierBranchMaster
            dCourierBranchMaster = New dCourierBranchMaster
            ' The keys are passed on, and Nothing always goes to the data layer's third argument
            ' whatever dt holds.
            rsMain = dCourierBranchMaster.GetRecord(pBrCode, pCode, Nothing)
            ' Set before the checks so both the null table and the empty table end as False.
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            dCourierBranchMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read here. For any mode except Insert, rsMain must already hold the row
    ''' from an earlier successful GetRecord, otherwise the Nothing or empty table makes FillRs
    ''' throw.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim bResult As Boolean
        Dim dCourierBranchMaster As New dCourierBranchMaster
        Try
            dCourierBranchMaster = New dCourierBranchMaster
            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New Data.DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Loads the table for keys 0, 0 so the new row takes its columns. If that table
                ' comes back Nothing, NewRow throws. FillRs then writes to the added row only when
                ' this table was empty, since otherwise Rows(0) is an existing row that
                ' FillProperties has already copied into the properties.
                GetRecord(0, 0)
                Dim NewRow As Data.DataRow
                NewRow = rsMain.NewRow
                rsMain.Rows.Add(NewRow)
            End If
            ' Properties must be copied into the row before the table is handed to the data layer.
            FillRs()
            bResult = dCourierBranchMaster.InsertUpdateRecord(rsMain)
            ' Copies Rows(0) back into the properties, so any values the data layer changed in the
            ' row during the save show up in the properties.
            FillProperties()
            dCourierBranchMaster = Nothing
            Return bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Gives pCode to the data layer's GetAutoNo and returns its result unchanged; the Finally
    ''' releases the data object whether or not the call fails.
    ''' </summary>
    Public Function AutoNo(ByVal pCode As Integer) As Integer
        Dim dCourierBranchMaster As New dCourierBranchMaster
        Try
            AutoNo = dCourierBranchMaster.GetAutoNo(pCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            dCourierBranchMaster = Nothing
        End Try
    End Function

End Class
