' Business layer for a record of cheque books sent to a branch, covering the branch's receipt of
' them and the authorisation or rejection of that receipt. The class mirrors one row in its
' properties: GetRecord loads it through dBranchInwardChqTrn into rsMain and FillProperties, and
' InsertUpdateRecord pushes the properties back through FillRs and saves. MarkAsReceived and
' PassRejectForMarkReceived bypass that state and read and save the row by key directly. Passing
' also moves the matching head-office stock rows into branch stock and marks indent stock
' received. Rejecting clears the despatch details on both the record and the stock rows. Errors
' are wrapped by LANVOVEXError with the method and module name and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bBranchInwardChqTrn

    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every catch block of this class, tagging each
    ''' rethrown error.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchInwardChqTrn"
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarPages As Short
    Private mvarSeries As String
    Private mvarStartNo As Integer
    Private mvarNoofBooks As Integer
    ''' <summary>
    ''' Held as Object so it can carry DBNull.Value as well as a date: FillProperties stores DBNull
    ''' for a null column, and FillRs writes DBNull when this is Nothing.
    ''' </summary>
    Private mvarRcdEntryDate As Object
    Private mvarRcdOperator As Integer
    Private mvarRcdSupervisor As Integer
    Private mvarRcdAuthoDate As Object
    Private mvarRcdAuthorised As Short
    Private mvarStatus As Short
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarDespatch As Short
    Private mvarDespatchAutho As Short
    Private mvarDispatchThru As String
    Private mvarDispatchRegNo As String
    Private mvarCurrencyCode As String
    Private mvarChequeValidity As Short
    Private mvarChequeType As Integer

    '**************************************************
    'Description(Initialization)
    '**************************************************

    Public BranchName As String


    ''' <summary>
    ''' FillProperties reads only Rows(0) and FillRs writes only Rows(0). GetRecord replaces this
    ''' table, and InsertUpdateRecord creates it when it is Nothing or on insert.
    ''' </summary>
    Private rsMain As DataTable
    ' DataTable to store record(s)

#Region "Property Procedures"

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

    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property StartNo() As Integer
        Get
            StartNo = mvarStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartNo = Value
        End Set
    End Property

    Public Property NoofBooks() As Integer
        Get
            NoofBooks = mvarNoofBooks
        End Get
        Set(ByVal Value As Integer)
            mvarNoofBooks = Value
        End Set
    End Property

    Public Property RcdEntryDate() As Object
        Get
            RcdEntryDate = mvarRcdEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarRcdEntryDate = Value
        End Set
    End Property

    Public Property RcdOperator() As Integer
        Get
            RcdOperator = mvarRcdOperator
        End Get
        Set(ByVal Value As Integer)
            mvarRcdOperator = Value
        End Set
    End Property

    Public Property RcdSupervisor() As Integer
        Get
            RcdSupervisor = mvarRcdSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarRcdSupervisor = Value
        End Set
    End Property

    Public Property RcdAuthoDate() As Object
        Get
            RcdAuthoDate = mvarRcdAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarRcdAuthoDate = Value
        End Set
    End Property

    ''' <summary>
    ''' RcdAuthorised, Status, Despatch and DespatchAutho are written by FillRs as they are, so a 0
    ''' here is stored as 0, not as null.
    ''' </summary>
    Public Property RcdAuthorised() As Short
        Get
            RcdAuthorised = mvarRcdAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarRcdAuthorised = Value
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

    Public Property DispatchThru() As String
        Get
            DispatchThru = mvarDispatchThru
        End Get
        Set(ByVal Value As String)
            mvarDispatchThru = Value
        End Set
    End Property

    Public Property DispatchRegNo() As String
        Get
            DispatchRegNo = mvarDispatchRegNo
        End Get
        Set(ByVal Value As String)
            mvarDispatchRegNo = Value
        End Set
    End Property

    Public Property Despatch() As Short
        Get
            Despatch = mvarDespatch
        End Get
        Set(ByVal Value As Short)
            mvarDespatch = Value
        End Set
    End Property

    Public Property DespatchAutho() As Short
        Get
            DespatchAutho = mvarDespatchAutho
        End Get
        Set(ByVal Value As Short)
            mvarDespatchAutho = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property ChequeType() As Integer
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal Value As Integer)
            mvarChequeType = Value
        End Set
    End Property

    Public Property ChequeValidity() As Short
        Get
            ChequeValidity = mvarChequeValidity
        End Get
        Set(ByVal Value As Short)
            mvarChequeValidity = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Needs rsMain to hold at least one row, which GetRecord checks before calling. Each IIf
    ''' returns Object, converted to the property's type at run time under Option Strict Off. Null
    ''' numeric columns become 0, null strings become "" and null dates stay DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        '**************************************************
        'Purpose:   Fills the properties from the recordset on current row
        '**************************************************
        Try
            With rsMain

                ' Auto is loaded here but FillRs never writes it, so the row's key stays as loaded
                ' or as the data layer assigns it.
                Auto = IIf(IsDBNull(.Rows(0)("Auto")) = True, 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")) = True, 0, .Rows(0)("BranchCode"))
                Pages = IIf(IsDBNull(.Rows(0)("Pages")) = True, 0, .Rows(0)("Pages"))
                Series = IIf(IsDBNull(.Rows(0)("Series")) = True, "", .Rows(0)("Series"))
                StartNo = IIf(IsDBNull(.Rows(0)("StartNo")) = True, 0, .Rows(0)("StartNo"))
                NoofBooks = IIf(IsDBNull(.Rows(0)("NoOfBooks")) = True, 0, .Rows(0)("NoOfBooks"))
                RcdEntryDate = IIf(IsDBNull(.Rows(0)("RcdEntryDate")) = True, DBNull.Value, .Rows(0)("RcdEntryDate"))
                RcdOperator = IIf(IsDBNull(.Rows(0)("RcdOperator")) = True, 0, .Rows(0)("RcdOperator"))
                RcdSupervisor = IIf(IsDBNull(.Rows(0)("RcdSupervisor")) = True, 0, .Rows(0)("RcdSupervisor"))
                RcdAuthoDate = IIf(IsDBNull(.Rows(0)("RcdAuthoDate")) = True, DBNull.Value, .Rows(0)("RcdAuthoDate"))
                RcdAuthorised = IIf(IsDBNull(.Rows(0)("RcdAuthorised")) = True, 0, .Rows(0)("RcdAuthorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")) = True, 0, .Rows(0)("Status"))
                Despatch = IIf(IsDBNull(.Rows(0)("Despatch")) = True, 0, .Rows(0)("Despatch"))
                DespatchAutho = IIf(IsDBNull(.Rows(0)("DespatchAutho")) = True, 0, .Rows(0)("DespatchAutho"))
                DispatchThru = IIf(IsDBNull(.Rows(0)("DispatchThru")) = True, "", .Rows(0)("DispatchThru"))
                DispatchRegNo = IIf(IsDBNull(.Rows(0)("DispatchRegNo")) = True, "", .Rows(0)("DispatchRegNo"))
                CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")) = True, "", .Rows(0)("CurrencyCode"))
                ChequeType = IIf(IsDBNull(.Rows(0)("ChequeType")) = True, 0, .Rows(0)("ChequeType"))

                ChequeValidity = IIf(IsDBNull(.Rows(0)("ChequeValidity")) = True, 0, .Rows(0)("ChequeValidity"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FillProperties, turning 0 and "" back into DBNull so a null column survives a round
    ''' trip. For example, a null Pages loads as 0 and is written back as DBNull.
    ''' </summary>
    Private Sub FillRs()

        '**************************************************
        'Purpose:   Fills Recordset from Properties
        '**************************************************

        Try
            With rsMain

                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
                .Rows(0)("Series") = IIf(Series = "", DBNull.Value, Series)
                .Rows(0)("StartNo") = IIf(StartNo = 0, DBNull.Value, StartNo)
                .Rows(0)("NoOfBooks") = IIf(NoofBooks = 0, DBNull.Value, NoofBooks)
                ' IsNothing is False for DBNull.Value, so a date loaded as DBNull is written back
                ' as the same DBNull.
                .Rows(0)("RcdEntryDate") = IIf(IsNothing(RcdEntryDate) = True, DBNull.Value, RcdEntryDate)
                .Rows(0)("RcdOperator") = IIf(RcdOperator = 0, DBNull.Value, RcdOperator)
                .Rows(0)("RcdSupervisor") = IIf(RcdSupervisor = 0, DBNull.Value, RcdSupervisor)
                .Rows(0)("RcdAuthoDate") = IIf(IsNothing(RcdAuthoDate) = True, DBNull.Value, RcdAuthoDate)
                .Rows(0)("RcdAuthorised") = RcdAuthorised
                .Rows(0)("Status") = Status
                .Rows(0)("Despatch") = Despatch
                .Rows(0)("DespatchAutho") = DespatchAutho
                .Rows(0)("DispatchThru") = IIf(DispatchThru = "", DBNull.Value, DispatchThru)
                .Rows(0)("DispatchRegNo") = IIf(DispatchRegNo = "", DBNull.Value, DispatchRegNo)
                ' Reads the backing field directly; the value is the same as the CurrencyCode
                ' property.
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("ChequeType") = IIf(ChequeType = 0, DBNull.Value, ChequeType)
                .Rows(0)("ChequeValidity") = IIf(ChequeValidity = 0, DBNull.Value, ChequeValidity)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The local rsMain is a data-layer object that shadows the rsMain field. Neither the field nor
    ''' any property changes; only the data layer's Boolean answer is returned.
    ''' </summary>
    Public Function GetRecordByStartPage(ByVal StartNo As Integer, ByVal Pages As Integer) As Boolean
        '**************************************************
        'Returns:   True/False
        'Logic:     Pass the Primary key / Unique key elements to validate existance.
        '**************************************************
        Try
            Dim rsMain As New dBranchInwardChqTrn

            GetRecordByStartPage = rsMain.GetRecordByStartPage(StartNo, Pages)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByStartPage", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False with the properties untouched when no row matches, but rsMain is still
    ''' replaced by the empty table. An update-mode InsertUpdateRecord after that would find no
    ''' Rows(0) for FillRs.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        '**************************************************
        'Returns:   True 
        'Purpose:   Gets the specific record identified and fills properties
        'Logic:     Specify the key for record retrieval
        '**************************************************

        Dim objData As dBranchInwardChqTrn
        Try
            objData = New dBranchInwardChqTrn

            rsMain = objData.GetRecord(lgAuto, "")

            If rsMain.Rows.Count = 0 Then Exit Function

            Call FillProperties()

            BranchName = gBranchName(BranchCode)
            GetRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In Insert mode, or when no table is loaded yet, this builds a new row. Otherwise FillRs
    ''' overwrites Rows(0) of the table left by GetRecord. UpdateMode is ByRef but is never assigned
    ''' here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        '**************************************************
        'Returns:   True/False
        'Purpose:   This method performs both insert and update of record
        'Logic:     InsertMode is decided by the recordset defined in Class module
        '           If RecordSet is not defined in the class, It opens the recordset
        '           and inserts a new record. If not, it updates the existing record in
        '           the recordset
        '**************************************************

        Dim objData As dBranchInwardChqTrn
        Try
            objData = New dBranchInwardChqTrn
            ' The working date is fetched for branch 0, whereas MarkAsReceived and
            ' PassRejectForMarkReceived pass the record's own BranchCode.
            Dim RecordDate As Object = FetchWorkingDate(0)
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord(0) replaces the DataTable created above with the data layer's result
                ' for key 0, which gives the table its columns. It overwrites the properties only
                ' if that result has rows.
                GetRecord(0)
                ' On insert the entry date is always the working date, overriding anything the
                ' caller set; on update the caller's value is kept.
                RcdEntryDate = RecordDate
                ' FillRs fills Rows(0), which is this appended row only when the key-0 lookup
                ' returned no rows.
                Dim rowNew As DataRow = rsMain.NewRow
                rsMain.Rows.Add(rowNew)
            End If
            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data layer; nothing in this object changes.
    ''' </summary>
    Public Function GetListToMarkReceived(ByVal lgBranchId As Integer) As DataTable
        Dim objData As dBranchInwardChqTrn
        Try
            objData = New dBranchInwardChqTrn
            Return objData.GetListToMarkReceived(lgBranchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReceived", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works on its own local copy of the row, so rsMain and the properties are untouched. It
    ''' returns False when lgAuto matches nothing. Otherwise it stamps the branch's working date as
    ''' entry date and iSpr as operator, then saves.
    ''' </summary>
    Public Function MarkAsReceived(ByVal lgAuto As Integer, ByVal iSpr As Integer) As Boolean
        Dim objData As dBranchInwardChqTrn
        Try
            Dim rsMain As DataTable
            Dim RecordDate As Object
            objData = New dBranchInwardChqTrn


            rsMain = objData.GetRecord(lgAuto, "")

            If rsMain.Rows.Count = 0 Then Return False

            RecordDate = FetchWorkingDate(rsMain.Rows(0)("BranchCode"))
            rsMain.Rows(0)("RcdEntryDate") = RecordDate
            rsMain.Rows(0)("RcdOperator") = iSpr


            Return objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsReceived", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises (Pass) or undoes (Reject) a receipt entered by MarkAsReceived. The row is loaded
    ''' fresh by key, and the final save of that row gives the return value; earlier save results
    ''' are overwritten.
    ''' </summary>
    Public Function PassRejectForMarkReceived(ByVal lgAuto As Integer, _
                                    ByVal iSpr As Integer, _
                                    ByVal intPassReject As TransactionPassRejectEnum) As Boolean

        ' Cheques to branch must be reversed properly

        Dim intStartNo As Integer
        Dim strCurrencyCode As String
        Dim objChequeBookStockTrnHO As dChequeBookStockTrnHO
        Dim objChequeBookStockTrnBR As bChequeBookStockTrnBr
        Dim objData As dBranchInwardChqTrn


        Try
            Dim rsMain As DataTable
            Dim rsTemp As DataTable
            Dim RecordDate As Object
            objData = New dBranchInwardChqTrn

            objChequeBookStockTrnHO = New dChequeBookStockTrnHO
            objChequeBookStockTrnBR = New bChequeBookStockTrnBr

            rsMain = objData.GetRecord(lgAuto, "")

            If rsMain.Rows.Count = 0 Then Return False

            ' The working date is for the record's branch and stamps the authorisation date here
            ' and the receipt dates on the stock rows.
            RecordDate = FetchWorkingDate(rsMain.Rows(0)("BranchCode"))

            If intPassReject = TransactionPassRejectEnum.Pass Then
                rsMain.Rows(0)("RcdAuthoDate") = RecordDate
                rsMain.Rows(0)("RcdSupervisor") = iSpr
                rsMain.Rows(0)("RcdAuthorised") = 1

                strCurrencyCode = IIf(IsDBNull(rsMain.Rows(0)("CurrencyCode")) = True, "", rsMain.Rows(0)("CurrencyCode"))
                ' Read straight into an Integer, so a non-null StartNo is expected. It becomes the
                ' running start page for the branch stock records below.
                intStartNo = rsMain.Rows(0)("StartNo")

                ' Fetches the head-office stock rows matching the record's branch, pages, series,
                ' start number, book count and currency. The other arguments (1, True, True) are
                ' fixed values.
                rsTemp = objChequeBookStockTrnHO.GetListToMarkBranch(rsMain.Rows(0)("BranchCode"), rsMain.Rows(0)("Pages"), rsMain.Rows(0)("Series"), _
                                                                     rsMain.Rows(0)("StartNo"), rsMain.Rows(0)("NoofBooks"), 1, True, rsMain.Rows(0)("CurrencyCode"), True)


                ' Under Option Strict Off the row count is used as a Boolean, so any nonzero count
                ' is True.
                If rsTemp.Rows.Count Then
                    For Each row As DataRow In rsTemp.Rows
                        row("RecDate") = RecordDate
                        row("RecBy") = rsMain.Rows(0)("RcdSupervisor")
                        row("RecAuthorised") = 1
                        ' One branch stock record is inserted per head-office row, reusing the
                        ' same bChequeBookStockTrnBr object. Each pass resets every field before
                        ' the insert.
                        With objChequeBookStockTrnBR
                            .BranchCode = rsMain.Rows(0)("BranchCode")
                            .Pages = rsMain.Rows(0)("Pages")
                            .Series = rsMain.Rows(0)("Series")
                            .StartPage = intStartNo
                            .RecBy = rsMain.Rows(0)("RcdSupervisor")
                            .RecAuthorised = 1
                            .RecDate = RecordDate
                            .CurrencyCode = strCurrencyCode
                            .ChequeType = IIf(IsDBNull(rsMain.Rows(0)("ChequeType")) = True, 0, rsMain.Rows(0)("ChequeType"))
                            PassRejectForMarkReceived = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' Advances the start page by one book's pages. For example, StartNo
                            ' 1001 and Pages 25 over three rows give branch records starting at
                            ' 1001, 1026 and 1051.
                            intStartNo += rsMain.Rows(0)("Pages")

                        End With
                    Next
                    ' Head-office rows, now carrying receipt date, receiver and authorised flag,
                    ' are saved after all branch inserts.
                    PassRejectForMarkReceived = objChequeBookStockTrnHO.InsertUpdateRecord(rsTemp)
                End If

                Dim objChequeBookIndentTrn As New dChequeBookIndentTrn

                ' ChequeType & "" turns a DBNull into "", which Val reads as 0, so a null cheque
                ' type is passed as 0.
                objChequeBookIndentTrn.MarkIndentStockReceived(rsMain.Rows(0)("BranchCode"), rsMain.Rows(0)("Pages"), Val(rsMain.Rows(0)("ChequeType") & ""), RecordDate)

                objChequeBookIndentTrn = Nothing


            ElseIf intPassReject = TransactionPassRejectEnum.Reject Then

                rsMain.Rows(0)("RcdEntryDate") = DBNull.Value
                rsMain.Rows(0)("RcdOperator") = DBNull.Value
                rsMain.Rows(0)("Despatch") = 0
                rsMain.Rows(0)("DespatchAutho") = 0
                rsMain.Rows(0)("DispatchThru") = DBNull.Value
                rsMain.Rows(0)("DispatchRegNo") = DBNull.Value
                rsTemp = objChequeBookStockTrnHO.GetListToMarkBranch(rsMain.Rows(0)("BranchCode"), rsMain.Rows(0)("Pages"), rsMain.Rows(0)("Series"), _
                                                                     rsMain.Rows(0)("StartNo"), rsMain.Rows(0)("NoofBooks"), 1, True, rsMain.Rows(0)("CurrencyCode"), True)


                ' Unlike Pass, this loop runs without a row-count check; an empty list simply
                ' saves nothing new. Each stock row loses its dispatch details and gets Status 0.
                For Each row As DataRow In rsTemp.Rows
                    row("DispatchDate") = DBNull.Value
                    row("DispatchBy") = DBNull.Value
                    row("DispatchThru") = DBNull.Value
                    row("DispatchRegNo") = DBNull.Value
                    row("DispatchAuthorised") = 0
                    row("Status") = 0
                Next
                PassRejectForMarkReceived = objChequeBookStockTrnHO.InsertUpdateRecord(rsTemp)

            End If

            ' Runs for Pass, Reject and any other enum value. For another value the row is saved
            ' without changes.
            PassRejectForMarkReceived = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForMarkReceived", gModuleName)
        Finally
            objData = Nothing
            objChequeBookStockTrnHO = Nothing
            objChequeBookStockTrnBR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pSpr defaults to 0 and is passed unchanged to the data layer along with the branch id.
    ''' </summary>
    Public Function GetListForReceivedAutho(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objData As dBranchInwardChqTrn
        Try
            objData = New dBranchInwardChqTrn
            Return objData.GetListForReceivedAutho(lgBranchId, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReceivedAutho", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
