' Business objects for two kinds of transaction record: images, which carry identity details, and
' documents, which carry byte content plus entry and authorisation stamps. Each class loads a
' table through its data class (dTrnImages or dTrnDocuments) and keeps it in rsMain.
' FillProperties copies row 0 of that table into private fields. InsertUpdateRecord copies the
' fields back with FillRs and hands the whole table to the data class. Only row 0 is ever mapped,
' so the fields mean nothing until GetRecord, GetRecordByRecNo or InsertUpdateRecord has set
' rsMain. The list methods bypass rsMain and return the data class's table directly.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one transaction image record. rsMain keeps the table from the last load, and
''' FillProperties and FillRs copy values between its first row and the fields. Every method
''' rethrows errors through LANVOVEXError with its own name and the module name.
''' </summary>
Public Class bTrnImages
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed as the module argument to LANVOVEXError in every Catch block of this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnImages" 'Not to be localized

    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Held as Object so it can be Nothing when the TrnDate column is DBNull; FillRs sends it back
    ''' through IsDateNull.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcNo As Double
    Private mvarPersonName As String
    Private mvarImageFileName As String
    Private mvarPassportFileName As String
    Private mvarNicFileName As String
    ''' <summary>
    ''' FillProperties fills this from trntime, using 0 when the column is DBNull. No property
    ''' exposes it, and FillRs does not write it back.
    ''' </summary>
    Private mvarTrnTime As Object
    Private mvarBirthYear As Short
    Private mvarNICNumber As String
    Private mvarPassportNo As String
    Private mvarRefAutoNo As Integer
    ''' <summary>
    ''' Stored as Long but exposed through the Integer RecNo property. With Option Strict Off the
    ''' getter narrows implicitly, so a value outside the Integer range throws OverflowException
    ''' when read.
    ''' </summary>
    Private mvarRecNo As Long 'local copy

    ''' <summary>
    ''' The table from the last data-class load; only Rows(0) is mapped to the fields. It stays
    ''' Nothing until a load or a save runs.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Reads and writes the Auto column through FillProperties and FillRs.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties reads this from the RecNo column, but FillRs never writes it, so setting it
    ''' changes nothing that InsertUpdateRecord saves.
    ''' </summary>
    Public Property RecNo() As Integer
        Get
            RecNo = mvarRecNo
        End Get
        Set(ByVal Value As Integer)
            mvarRecNo = Value
        End Set
    End Property


    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property


    Public Property PersonName() As String
        Get
            PersonName = mvarPersonName
        End Get
        Set(ByVal Value As String)
            mvarPersonName = Value
        End Set
    End Property


    Public Property ImageFileName() As String
        Get
            ImageFileName = mvarImageFileName
        End Get
        Set(value As String)
            mvarImageFileName = value
        End Set
    End Property

    Public Property PassportFileName() As String
        Get
            PassportFileName = mvarPassportFileName
        End Get
        Set(value As String)
            mvarPassportFileName = value
        End Set
    End Property

    Public Property NicFileName() As String
        Get
            NicFileName = mvarNicFileName
        End Get
        Set(value As String)
            mvarNicFileName = value
        End Set
    End Property

    Public Property BirthYear() As Short
        Get
            BirthYear = mvarBirthYear
        End Get
        Set(ByVal Value As Short)
            mvarBirthYear = Value
        End Set
    End Property


    Public Property NICNumber() As String
        Get
            NICNumber = mvarNICNumber
        End Get
        Set(ByVal Value As String)
            mvarNICNumber = Value
        End Set
    End Property
    Public Property PassportNo() As String
        Get
            PassportNo = mvarPassportNo
        End Get
        Set(ByVal Value As String)
            mvarPassportNo = Value
        End Set
    End Property
    Public Property RefAutoNo() As Integer
        Get
            RefAutoNo = mvarRefAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefAutoNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the fields, mapping DBNull to 0, an empty string, or Nothing for TrnDate.
    ''' A Nothing or empty rsMain returns at once, so earlier field values stay. IIf returns Object,
    ''' and Option Strict Off converts each value to its field's type at run time; a value that
    ''' cannot convert throws and is rethrown.
    ''' </summary>
    Private Sub FillProperties()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            Try
                With rsMain.Rows(0)
                    mvarAuto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    mvarTrnDate = IIf(IsDBNull(.Item("TrnDate")), Nothing, .Item("TrnDate"))
                    mvarBranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                    mvarAcNo = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                    mvarPersonName = IIf(IsDBNull(.Item("personname")), "", .Item("personname"))
                    ' ImageFileName is the one file-name property whose column, filename, has a
                    ' different name.
                    mvarImageFileName = IIf(IsDBNull(.Item("filename")), "", .Item("filename"))
                    mvarTrnTime = IIf(IsDBNull(.Item("trntime")), 0, .Item("trntime"))
                    mvarBirthYear = IIf(IsDBNull(.Item("BirthYear")), 0, .Item("BirthYear"))
                    mvarNICNumber = IIf(IsDBNull(.Item("NICNumber")), "", .Item("NICNumber"))
                    mvarPassportNo = IIf(IsDBNull(.Item("PassportNo")), "", .Item("PassportNo"))
                    mvarRefAutoNo = IIf(IsDBNull(.Item("RefAutoNo")), 0, .Item("RefAutoNo"))
                    mvarNicFileName = IIf(IsDBNull(.Item("NicFileName")), "", .Item("NicFileName"))
                    mvarPassportFileName = IIf(IsDBNull(.Item("PassportFileName")), "", .Item("PassportFileName"))
                    mvarRecNo = IIf(IsDBNull(.Item("RecNo")), 0, .Item("RecNo"))
                End With
            Catch myError As Exception
                Throw LANVOVEXError(myError, "FillProperties", gModuleName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the fields into row 0 for InsertUpdateRecord. Like FillProperties, it does nothing
    ''' when rsMain is Nothing or empty, and the data class then receives the table unchanged. RecNo
    ''' and the trntime value are not written.
    ''' </summary>
    Private Sub FillRs()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            Try
                With rsMain.Rows(0)
                    .Item("Auto") = mvarAuto
                    ' TrnDate goes out as DBNull when IsDateNull says so; otherwise the stored
                    ' Object is written as it is.
                    .Item("TrnDate") = IIf(IsDateNull(TrnDate), System.DBNull.Value, TrnDate)
                    .Item("BranchCode") = mvarBranchCode
                    .Item("Acno") = mvarAcNo
                    .Item("personname") = mvarPersonName
                    .Item("filename") = mvarImageFileName
                    .Item("BirthYear") = mvarBirthYear
                    ' An empty NICNumber or PassportNo and a zero RefAutoNo become DBNull, while
                    ' the other strings are written even when empty. The round trip keeps field
                    ' values: NICNumber "" is stored as DBNull, and FillProperties turns DBNull
                    ' back into "".
                    .Item("NICNumber") = IIf(mvarNICNumber = "", System.DBNull.Value, mvarNICNumber)
                    .Item("PassportNo") = IIf(mvarPassportNo = "", System.DBNull.Value, mvarPassportNo)
                    .Item("RefAutoNo") = IIf(mvarRefAutoNo = 0, System.DBNull.Value, mvarRefAutoNo)
                    .Item("NicFileName") = mvarNicFileName
                    .Item("PassportFileName") = mvarPassportFileName
                End With
            Catch myError As Exception
                Throw LANVOVEXError(myError, "FillRs", gModuleName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads one image record by auto number, date and branch. It returns True only when the data
    ''' class returns at least one row. Otherwise the result stays False and the fields keep their
    ''' previous values, yet rsMain is still replaced by whatever came back, even Nothing.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As Boolean

        Dim rsData As dTrnImages
        Try
            rsData = New dTrnImages
            ' The data class takes the keys in branch, date, auto order, the reverse of this
            ' method's own parameters.
            rsMain = rsData.GetRecord(pBranchCode, pTrnDate, pAutoNo)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then

                    FillProperties()
                    GetRecord = True
                End If
            End If
            rsData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same load-and-map pattern as GetRecord, keyed by RecNo alone; the second argument passed to
    ''' the data class is always an empty string.
    ''' </summary>
    Public Function GetRecordByRecNo(ByVal pRecNo As Integer) As Boolean

        Try
            Dim rsData As dTrnImages = New dTrnImages
            rsMain = rsData.GetRecordByRecNo(pRecNo, "")
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordByRecNo = True
                End If
            End If
            rsData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecordByRecNo", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Saves the fields through the data class. In Insert mode, or when nothing is loaded yet,
    ''' rsMain is rebuilt by a lookup before any row is added; in update mode the loaded row 0 is
    ''' overwritten. It returns the data class's result. UpdateMode is ByRef but is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim rsData As dTrnImages = New dTrnImages

            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' rsMain becomes whatever the data class returns for auto number 0 with the
                ' current TrnDate and BranchCode, replacing the New DataTable just assigned. If
                ' that lookup finds a row, GetRecord also runs FillProperties, and the caller's
                ' field values are replaced by that row's before FillRs runs.
                Call GetRecord(0, TrnDate, BranchCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' FillRs writes only Rows(0), so the added row is the one filled only when the
                ' lookup returned an empty table. If the lookup returned Nothing, this line throws
                ' and the error is rethrown.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' In update mode with an empty or missing table, this returns without writing, because
            ' of FillRs's guard.
            Call FillRs()

            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
            rsData = Nothing
            If InsertUpdateRecord Then
                ' Re-reads row 0 after a successful save so the fields match the table as the data
                ' class left it.
                Call FillProperties()
            End If
        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data class; rsMain and the fields are not touched.
    ''' </summary>
    Public Function GetListSearchPersonName(ByVal iPersonName As String) As DataTable
        GetListSearchPersonName = New DataTable
        Try
            Dim rsData As dTrnImages = New dTrnImages
            GetListSearchPersonName = rsData.GetListSearchPersonName(iPersonName)
            rsData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetListSearchPersonName", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Forwards every filter to the data class unchanged. Each value parameter comes with a Short
    ''' ...Cnd argument, which the data class interprets. pBrCode is Short here, while BranchCode is
    ''' Integer.
    ''' </summary>
    Public Function GetListBySpecificCriteria(ByVal iPersonName As String, ByVal pBirthYear As Short, _
                                              ByVal pBirthYrCnd As Short, ByVal pNicNumber As String, _
                                              ByVal pNicNumberCnd As Short, ByVal pPassportNo As String, _
                                              ByVal pPassportNoCnd As Short, ByVal pBrCode As Short, _
                                              ByVal pStDate As Object, ByVal pEndDate As Object) As DataTable

        GetListBySpecificCriteria = New DataTable
        Try
            Dim rsData As dTrnImages = New dTrnImages
            GetListBySpecificCriteria = rsData.GetListBySpecificCriteria(iPersonName, pBirthYear, pBirthYrCnd, _
                                                                         pNicNumber, pNicNumberCnd, pPassportNo, _
                                                                         pPassportNoCnd, pBrCode, pStDate, pEndDate)
            rsData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetListBySpecificCriteria", gModuleName)

        End Try
    End Function


    ''' <summary>
    ''' Same pass-through as GetListBySpecificCriteria, but without the ...Cnd arguments or the date
    ''' range.
    ''' </summary>
    Public Function GetList(ByVal iPersonName As String, ByVal pBirthYear As Short, _
                            ByVal pNicNumber As String, ByVal pPassportNo As String, ByVal pBrCode As Short) As DataTable
        GetList = New DataTable
        Try
            Dim rsData As dTrnImages = New dTrnImages
            GetList = rsData.GetList(iPersonName, pBirthYear, pNicNumber, pPassportNo, pBrCode)
            rsData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetList", gModuleName)

        End Try
    End Function

End Class

''' <summary>
''' Business object for one transaction document row, covering its byte content and its entry and
''' authorisation stamps. It follows the same rsMain, FillProperties and FillRs pattern as
''' bTrnImages, but without the Nothing and empty-table guards.
''' </summary>
Public Class bTrnDocuments
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnDocuments"

    Private mvarAuto As Integer
    Private mvarDailyAuto As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' The Date fields cannot hold Nothing, so the date columns go through GetDateFromDB and
    ''' GetDateForDB instead of an IIf on DBNull.
    ''' </summary>
    Private mvarTransactionDate As Date
    Private mvarFileName As String
    Private mvarDescription As String
    ''' <summary>
    ''' Holds the document bytes as Object. FillRs casts it to Byte(), so any other value set here
    ''' makes the save throw.
    ''' </summary>
    Private mvarDocument As Object
    Private mvarEntryOpr As Integer
    Private mvarEntryDate As Date
    Private mvarEntryTime As Date
    Private mvarEntryNode As Integer
    Private mvarStatus As Integer
    Private mvarAuthorised As Integer
    Private mvarAuthoOpr As Integer
    Private mvarAuthoDate As Date
    Private mvarAuthoTime As Date
    Private mvarAuthoNode As Integer

    ''' <summary>
    ''' Same role as in bTrnImages, but FillProperties and FillRs index Rows(0) directly, so both
    ''' throw when it is Nothing or empty.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            Return mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property TransactionDate() As Date
        Get
            Return mvarTransactionDate
        End Get
        Set(ByVal Value As Date)
            mvarTransactionDate = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Public Property Document() As Object
        Get
            Return mvarDocument
        End Get
        Set(ByVal Value As Object)
            mvarDocument = Value
        End Set
    End Property
    Public Property EntryOpr() As Integer
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property
    Public Property EntryDate() As Date
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
        End Set
    End Property
    Public Property EntryTime() As Date
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
    Public Property Authorised() As Integer
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property AuthoOpr() As Integer
        Get
            Return mvarAuthoOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoOpr = Value
        End Set
    End Property
    Public Property AuthoDate() As Date
        Get
            Return mvarAuthoDate
        End Get
        Set(ByVal Value As Date)
            mvarAuthoDate = Value
        End Set
    End Property
    Public Property AuthoTime() As Date
        Get
            Return mvarAuthoTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthoTime = Value
        End Set
    End Property
    Public Property AuthoNode() As Integer
        Get
            Return mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the fields with no Nothing or row-count check. GetRecord calls it only
    ''' after confirming rows, and InsertUpdateRecord only after FillRs has already used row 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                mvarAuto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                mvarDailyAuto = IIf(IsDBNull(.Item("DailyAuto")), 0, .Item("DailyAuto"))
                mvarBranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                ' Each date column is converted by GetDateFromDB, which takes the raw column
                ' value, DBNull included.
                mvarTransactionDate = GetDateFromDB(.Item("TransactionDate"))
                mvarFileName = IIf(IsDBNull(.Item("FileName")), "", .Item("FileName"))
                mvarDescription = IIf(IsDBNull(.Item("Description")), "", .Item("Description"))
                If IsDBNull(.Item("Document")) Then
                    mvarDocument = Nothing
                Else
                    ' The column must hold a byte array. Any other type fails the cast and is
                    ' rethrown through LANVOVEXError.
                    mvarDocument = CType(.Item("Document"), Byte())
                End If
                mvarEntryOpr = IIf(IsDBNull(.Item("EntryOpr")), 0, .Item("EntryOpr"))
                mvarEntryDate = GetDateFromDB(.Item("EntryDate"))
                mvarEntryTime = GetDateFromDB(.Item("EntryTime"))
                mvarEntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                mvarStatus = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                mvarAuthorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                mvarAuthoOpr = IIf(IsDBNull(.Item("AuthoOpr")), 0, .Item("AuthoOpr"))
                mvarAuthoDate = GetDateFromDB(.Item("AuthoDate"))
                mvarAuthoTime = GetDateFromDB(.Item("AuthoTime"))
                mvarAuthoNode = IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode"))
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the fields into row 0. Zero ids, operator numbers and node numbers become DBNull, and
    ''' so do empty strings. For example, Auto 0 is saved as DBNull and FillProperties reads it back
    ''' as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("Auto") = IIf(mvarAuto = 0, System.DBNull.Value, mvarAuto)
                .Item("DailyAuto") = IIf(mvarDailyAuto = 0, System.DBNull.Value, mvarDailyAuto)
                .Item("BranchCode") = IIf(mvarBranchCode = 0, System.DBNull.Value, mvarBranchCode)
                .Item("TransactionDate") = GetDateForDB(mvarTransactionDate)
                .Item("FileName") = IIf(mvarFileName = "", System.DBNull.Value, mvarFileName)
                .Item("Description") = IIf(mvarDescription = "", System.DBNull.Value, mvarDescription)
                ' A Nothing document is saved as DBNull, which FillProperties maps back to
                ' Nothing.
                If IsNothing(mvarDocument) Then
                    .Item("Document") = System.DBNull.Value
                Else
                    .Item("Document") = CType(mvarDocument, Byte())
                End If
                .Item("EntryOpr") = IIf(mvarEntryOpr = 0, System.DBNull.Value, mvarEntryOpr)
                .Item("EntryDate") = GetDateForDB(mvarEntryDate)
                .Item("EntryTime") = GetDateForDB(mvarEntryTime)
                .Item("EntryNode") = IIf(mvarEntryNode = 0, System.DBNull.Value, mvarEntryNode)
                ' Status and Authorised keep 0 as a real value instead of turning it into DBNull.
                .Item("Status") = mvarStatus
                .Item("Authorised") = mvarAuthorised
                .Item("AuthoOpr") = IIf(mvarAuthoOpr = 0, System.DBNull.Value, mvarAuthoOpr)
                .Item("AuthoDate") = GetDateForDB(mvarAuthoDate)
                .Item("AuthoTime") = GetDateForDB(mvarAuthoTime)
                .Item("AuthoNode") = IIf(mvarAuthoNode = 0, System.DBNull.Value, mvarAuthoNode)
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one document by Auto. It returns True only when at least one row comes back. Otherwise
    ''' the fields keep their previous values, while rsMain is still replaced.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean

        Try
            Dim rsData As New dTrnDocuments
            rsMain = rsData.GetRecord(pAuto)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            rsData = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same save flow as bTrnImages.InsertUpdateRecord: rebuild rsMain for inserts, add a row, fill
    ''' row 0, pass the table to the data class, and reload the fields on True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim rsData As New dTrnDocuments

            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The lookup here uses -1 where bTrnImages uses 0. rsMain becomes whatever the
                ' data class returns, and if it returns a row, FillProperties maps that row over
                ' the caller's fields before FillRs runs.
                Call GetRecord(-1)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The added row is the Rows(0) that FillRs fills only when the lookup returned an
                ' empty table; a Nothing result makes this line throw.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' Unlike bTrnImages, FillRs here has no guard. Calling it in update mode with no
            ' loaded row throws, and the error is rethrown through LANVOVEXError.
            Call FillRs()

            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
            rsData = Nothing
            If InsertUpdateRecord Then
                Call FillProperties()
            End If
        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data class that leaves rsMain and the fields untouched. pIsForAutho and
    ''' the other arguments are forwarded unchanged.
    ''' </summary>
    Public Function GetDocumentListForTrn(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, ByVal pTransactionCode As Integer, _
                                          ByVal pIsForAutho As Boolean) As DataTable

        Try
            Dim rsData As New dTrnDocuments
            GetDocumentListForTrn = rsData.GetDocumentListForTrn(pDailyAuto, pTrnDate, pTransactionCode, pIsForAutho)
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetDocumentListForTrn", gModuleName)
        End Try
    End Function
End Class
