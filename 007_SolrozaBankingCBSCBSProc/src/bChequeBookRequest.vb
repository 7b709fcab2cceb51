''' <summary>
''' Business object for one cheque-book request. It keeps the loaded DataTable in rsMain and maps it
''' to and from typed properties. Loading, saving, deleting and listing are all handled by
''' CBSData.dChequeBookRequest, and any failure is rethrown through LANVOVEXError with the method name.
''' </summary>
Public Class bChequeBookRequest
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed, with the method name, to LANVOVEXError in every Catch block, so a
    ''' rethrown error names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookRequest"
    ''' <summary>
    ''' Backing fields for the public properties. FillProperties loads them from row 0 of rsMain and
    ''' FillRs writes them back, with zero or empty values standing for database NULL.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' AcNo is held as a Double, and FillRs stores it as NULL when it equals 0.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarPages As Short
    Private mvarNoOfBooks As Short
    Private mvarParticulars As String
    Private mvarOpr As Short
    Private mvarSpr As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Typed as Object rather than Date so that it can hold DBNull.Value, which FillProperties
    ''' assigns when the column is NULL.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarAsciiGenerated As Short
    Private mvarAsciiGeneratedDate As Object
    Private mvarAsciiGeneratedOpr As Short
    Private mvarBearerOrder As Short
    ''' <summary>
    ''' StartingChqNumber and EndingChqNumber are stored independently, and nothing in this class
    ''' checks that the ending number is not below the starting one.
    ''' </summary>
    Private mvarStartingChqNumber As Integer
    Private mvarEndingChqNumber As Integer
    Private mvarPatternNo As String
    Private mvarSubPatternNo As String
    Private mvarCharges As Decimal
    ''' <summary>
    ''' Table returned by the data class's GetRecord. FillProperties reads only its first row and
    ''' FillRs writes only its first row, while the whole table is passed back on save. It stays
    ''' Nothing until GetRecord or InsertUpdateRecord runs.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' FillProperties reads Auto from the row, but FillRs never writes it, so changing Auto does
    ''' not change the saved row. InsertUpdateRecord uses it only to load the record when nothing is
    ''' loaded yet.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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


    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property NoOfBooks() As Short
        Get
            NoOfBooks = mvarNoOfBooks
        End Get
        Set(ByVal Value As Short)
            mvarNoOfBooks = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property

    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' May return DBNull.Value as well as a date, so callers should test with IsDBNull before
    ''' converting it.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property AsciiGenerated() As Short
        Get
            AsciiGenerated = mvarAsciiGenerated
        End Get
        Set(ByVal Value As Short)
            mvarAsciiGenerated = Value
        End Set
    End Property

    ''' <summary>
    ''' Like EntryDate, this holds DBNull.Value when the loaded column was NULL.
    ''' </summary>
    Public Property AsciiGeneratedDate() As Object
        Get
            AsciiGeneratedDate = mvarAsciiGeneratedDate
        End Get
        Set(ByVal Value As Object)
            mvarAsciiGeneratedDate = Value
        End Set
    End Property

    Public Property AsciiGeneratedOpr() As Short
        Get
            AsciiGeneratedOpr = mvarAsciiGeneratedOpr
        End Get
        Set(ByVal Value As Short)
            mvarAsciiGeneratedOpr = Value
        End Set
    End Property

    Public Property BearerOrder() As Short
        Get
            BearerOrder = mvarBearerOrder
        End Get
        Set(ByVal Value As Short)
            mvarBearerOrder = Value
        End Set
    End Property

    Public Property StartingChqNumber() As Integer
        Get
            StartingChqNumber = mvarStartingChqNumber
        End Get
        Set(ByVal Value As Integer)
            mvarStartingChqNumber = Value
        End Set
    End Property


    Public Property EndingChqNumber() As Integer
        Get
            EndingChqNumber = mvarEndingChqNumber
        End Get
        Set(ByVal Value As Integer)
            mvarEndingChqNumber = Value
        End Set
    End Property


    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property


    Public Property SubPatternNo() As String
        Get
            SubPatternNo = mvarSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSubPatternNo = Value
        End Set
    End Property


    ''' <summary>
    ''' FillRs saves a value of 0 as NULL, so a zero charge and a missing charge read back the same.
    ''' </summary>
    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning NULL numbers into 0, NULL strings into
    ''' "" and NULL dates into DBNull.Value. GetRecord is its only caller and calls it only after
    ''' checking that a row exists.
    ''' </summary>
    Private Sub FillProperties()
        Dim ObjRecordset As DataTable

        Try
            ' Each assignment uses IIf, which evaluates both branches before choosing one. The
            ' chosen Object is then converted at run time to the property's type. A value that
            ' does not fit raises an overflow, which the Catch below rethrows; for example, a
            ' column holding 40000 assigned to a Short property.
            ObjRecordset = rsMain
            'Auto
            Auto = IIf(IsDBNull(ObjRecordset.Rows(0)("Auto")), 0, ObjRecordset.Rows(0)("Auto"))
            'BranchCode
            BranchCode = IIf(IsDBNull(ObjRecordset.Rows(0)("BranchCode")), 0, ObjRecordset.Rows(0)("BranchCode"))
            'AcNo
            AcNo = IIf(IsDBNull(ObjRecordset.Rows(0)("AcNo")), 0, ObjRecordset.Rows(0)("AcNo"))
            'Pages
            Pages = IIf(IsDBNull(ObjRecordset.Rows(0)("Pages")), 0, ObjRecordset.Rows(0)("Pages"))
            'NoOfBooks
            NoOfBooks = IIf(IsDBNull(ObjRecordset.Rows(0)("NoOfBooks")), 0, ObjRecordset.Rows(0)("NoOfBooks"))
            'Particulars
            Particulars = IIf(IsDBNull(ObjRecordset.Rows(0)("Particulars")), "", ObjRecordset.Rows(0)("Particulars"))
            'Opr
            Opr = IIf(IsDBNull(ObjRecordset.Rows(0)("Opr")), 0, ObjRecordset.Rows(0)("Opr"))
            'Spr
            Spr = IIf(IsDBNull(ObjRecordset.Rows(0)("Spr")), 0, ObjRecordset.Rows(0)("Spr"))
            'Status
            Status = IIf(IsDBNull(ObjRecordset.Rows(0)("Status")), 0, ObjRecordset.Rows(0)("Status"))
            'Authorised
            Authorised = IIf(IsDBNull(ObjRecordset.Rows(0)("Authorised")), 0, ObjRecordset.Rows(0)("Authorised"))
            'EntryDate
            EntryDate = IIf(IsDBNull(ObjRecordset.Rows(0)("EntryDate")), DBNull.Value, ObjRecordset.Rows(0)("EntryDate"))
            'AsciiGenerated
            AsciiGenerated = IIf(IsDBNull(ObjRecordset.Rows(0)("AsciiGenerated")), 0, ObjRecordset.Rows(0)("AsciiGenerated"))
            'AsciiGeneratedDate
            AsciiGeneratedDate = IIf(IsDBNull(ObjRecordset.Rows(0)("AsciiGeneratedDate")), DBNull.Value, ObjRecordset.Rows(0)("AsciiGeneratedDate"))
            'AsciiGeneratedOpr
            AsciiGeneratedOpr = IIf(IsDBNull(ObjRecordset.Rows(0)("AsciiGeneratedOpr")), 0, ObjRecordset.Rows(0)("AsciiGeneratedOpr"))
            'BearerOrder
            BearerOrder = IIf(IsDBNull(ObjRecordset.Rows(0)("BearerOrder")), 0, ObjRecordset.Rows(0)("BearerOrder"))
            'StartingChqNumber
            StartingChqNumber = IIf(IsDBNull(ObjRecordset.Rows(0)("StartingChqNumber")), 0, ObjRecordset.Rows(0)("StartingChqNumber"))
            'EndingChqNumber
            EndingChqNumber = IIf(IsDBNull(ObjRecordset.Rows(0)("EndingChqNumber")), 0, ObjRecordset.Rows(0)("EndingChqNumber"))
            'PatternNo
            PatternNo = IIf(IsDBNull(ObjRecordset.Rows(0)("PatternNo")), "", ObjRecordset.Rows(0)("PatternNo"))
            'SubPatternNo
            SubPatternNo = IIf(IsDBNull(ObjRecordset.Rows(0)("SubPatternNo")), "", ObjRecordset.Rows(0)("SubPatternNo"))
            'Charges
            Charges = IIf(IsDBNull(ObjRecordset.Rows(0)("Charges")), 0, ObjRecordset.Rows(0)("Charges"))

            ' This only clears the local reference, and rsMain still holds the table.
            ObjRecordset = Nothing
        Catch exc As Exception
            ' Errors, including a missing row 0 or a missing column, are wrapped with the method
            ' and module name and rethrown.
            Throw LANVOVEXError(exc, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Reverse of FillProperties: writes every property except Auto into row 0 of rsMain. Every
    ''' numeric 0 and every "" string is written as NULL, so a real 0 is never stored as 0. For
    ''' example, Status = 0 saves NULL, and FillProperties later reads that NULL back as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim ObjRecordset As DataTable

        Try
            ' For the two Object date properties, only Nothing becomes NULL. A DBNull.Value kept
            ' from loading is written as it is, and any other Object is left for the DataTable to
            ' convert to the column type.
            ObjRecordset = rsMain
            'BranchCode
            ObjRecordset.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            'AcNo
            ObjRecordset.Rows(0)("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
            'Pages
            ObjRecordset.Rows(0)("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
            'NoOfBooks
            ObjRecordset.Rows(0)("NoOfBooks") = IIf(NoOfBooks = 0, DBNull.Value, NoOfBooks)
            'Particulars
            ObjRecordset.Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            'Opr
            ObjRecordset.Rows(0)("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
            'Spr
            ObjRecordset.Rows(0)("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
            'Status
            ObjRecordset.Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)

            'Authorised
            ObjRecordset.Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            'EntryDate
            ObjRecordset.Rows(0)("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
            'AsciiGenerated
            ObjRecordset.Rows(0)("AsciiGenerated") = IIf(AsciiGenerated = 0, DBNull.Value, AsciiGenerated)
            'AsciiGeneratedDate
            ObjRecordset.Rows(0)("AsciiGeneratedDate") = IIf(IsNothing(AsciiGeneratedDate), DBNull.Value, AsciiGeneratedDate)
            'AsciiGeneratedOpr
            ObjRecordset.Rows(0)("AsciiGeneratedOpr") = IIf(AsciiGeneratedOpr = 0, DBNull.Value, AsciiGeneratedOpr)
            'BearerOrder
            ObjRecordset.Rows(0)("BearerOrder") = IIf(BearerOrder = 0, DBNull.Value, BearerOrder)
            'StartingChqNumber
            ObjRecordset.Rows(0)("StartingChqNumber") = IIf(StartingChqNumber = 0, DBNull.Value, StartingChqNumber)
            'EndingChqNumber
            ObjRecordset.Rows(0)("EndingChqNumber") = IIf(EndingChqNumber = 0, DBNull.Value, EndingChqNumber)
            'PatternNo
            ObjRecordset.Rows(0)("PatternNo") = IIf(PatternNo = "", DBNull.Value, PatternNo)
            'SubPatternNo
            ObjRecordset.Rows(0)("SubPatternNo") = IIf(SubPatternNo = "", DBNull.Value, SubPatternNo)
            'Charges
            ObjRecordset.Rows(0)("Charges") = IIf(Charges = 0, DBNull.Value, Charges)


            ObjRecordset = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", gModuleName)
        End Try
    End Sub


#Region "Functions"
    ''' <summary>
    ''' Loads one request by its Auto value and fills the properties. Returns True only when the
    ''' data class returns at least one row. Otherwise it returns the default False and leaves the
    ''' properties unchanged, but rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim ObjChequeBookRequest As CBSData.dChequeBookRequest

        Try
            ObjChequeBookRequest = New CBSData.dChequeBookRequest
            ' The second argument is always passed here as "".
            rsMain = ObjChequeBookRequest.GetRecord(pAuto, "")


            ' If the data class returned Nothing, this line would raise a NullReferenceException,
            ' which the Catch rethrows.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", gModuleName)
        Finally
            ' Releases the data-class reference whether or not the load succeeded.
            ObjChequeBookRequest = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves this object through the data class. In Insert mode a blank row is added and filled; in
    ''' any other mode the loaded row 0 is overwritten with the property values. UpdateMode is taken
    ''' ByRef but is never assigned in this method, and the data class's result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim ObjChequeBookRequest As CBSData.dChequeBookRequest = New CBSData.dChequeBookRequest
        Dim NewRow As DataRow
        Try

            ' When nothing has been loaded yet, the record is fetched by the current Auto so that
            ' an update has a row to fill, and the new DataTable is replaced at once by the table
            ' GetRecord fetches. If that fetch finds no row and the mode is not Insert, FillRs
            ' finds no row 0 and its error is rethrown.
            If rsMain Is Nothing Then
                rsMain = New DataTable : Call GetRecord(Auto)
            End If

            'Add a new Record to the Recordset in case of Insertmode
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The new row is put at index 0, ahead of any rows already loaded, so it is the
                ' row that FillRs fills.
                NewRow = rsMain.NewRow()
                ' Every row in rsMain, the new one and any loaded ones alike, is then handed to
                ' the data class's InsertUpdateRecord in one table.
                rsMain.Rows.InsertAt(NewRow, 0)
            End If


            'Code to save Old Values
            'No old value needed to save for this table.

            'Fill The Record into the fields of recordset
            Call FillRs()

            'Call the common insertupdate function in the data class
            'Pass the recordset to this
            InsertUpdateRecord = ObjChequeBookRequest.InsertUpdateRecord(rsMain)

            ' Nothing runs on success, so the result is simply returned.
            If InsertUpdateRecord = True Then

                'Code to save New Values
                'No new value to save for this table.

            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
        Finally
            ObjChequeBookRequest = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data class that returns its table of requests for the branch, with the
    ''' flag passed on unchanged. It does not touch rsMain or any property.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal blnIncludeAsciiGen As Boolean) As DataTable
        Dim ObjChequeBookRequest As CBSData.dChequeBookRequest
        Try
            ObjChequeBookRequest = New CBSData.dChequeBookRequest
            GetList = ObjChequeBookRequest.GetList(pBranchCode, blnIncludeAsciiGen)


        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            ObjChequeBookRequest = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns whatever next number the data class gives. This object's Auto is not set here, so a
    ''' caller that wants the number on the object must assign it.
    ''' </summary>
    Public Function GetNextAutoNo() As Integer
        Dim ObjChequeBookRequest As CBSData.dChequeBookRequest
        Try
            ObjChequeBookRequest = New CBSData.dChequeBookRequest
            GetNextAutoNo = ObjChequeBookRequest.GetNextAutoNo()

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            ObjChequeBookRequest = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The optional arguments default to Only_UnAuthorised and a pSpr of 0 before both are passed
    ''' unchanged to the data class. Neither rsMain nor the properties are affected.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.Only_UnAuthorised, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim ObjChequeBookRequest As CBSData.dChequeBookRequest = New CBSData.dChequeBookRequest
            GetUnAuthorisedList = ObjChequeBookRequest.GetUnAuthorisedList(pBranchCode, pGetCondition, pSpr)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Declared with no return type, so it returns an Object holding whatever the data class
    ''' returns. It deletes by the given iAuto rather than this object's Auto, and it leaves rsMain
    ''' and the properties as they are.
    ''' </summary>
    Public Function DeleteChequeBookRequest(ByVal iAuto As Integer)
        Try
            Dim ObjChequeBookRequest As CBSData.dChequeBookRequest = New CBSData.dChequeBookRequest
            DeleteChequeBookRequest = ObjChequeBookRequest.DeleteChequeBookRequest(iAuto)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "DeleteChequeBookRequest", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Passes the base type and the branch range straight to the data class and returns its table.
    ''' No check is made that pFromBranchCode is not above pToBranchCode.
    ''' </summary>
    Public Function GetChequeDataForAscii(ByVal BaseType As Enums.EnumClass.BaseTypeEnum, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer) As DataTable
        Try
            Dim ObjChequeBookRequest As CBSData.dChequeBookRequest = New CBSData.dChequeBookRequest
            GetChequeDataForAscii = ObjChequeBookRequest.GetChequeDataForAscii(BaseType, pFromBranchCode, pToBranchCode)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetChequeDataForAscii", gModuleName)
        End Try
    End Function

#End Region

End Class
