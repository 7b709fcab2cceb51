' Loads, validates and saves one branch stock row, which holds a receipt series with a numbered
' range plus dispatch and receive operators, dates and authorisation flags. GetRecord fetches the
' row through dFDBranchStock into rsMain and FillProperties copies it into the properties.
' InsertUpdateRecord then runs FillRs to write the properties back into that same first row and
' hands the table to the data class. On insert, the range is also checked against a matching
' bFDStock record. MarkAsStockReceived and PassReject follow a load, change, save order on the
' row, while the list and lookup functions only pass their arguments to the data class. Validation
' messages are joined into ErrorStr, each ending in "|".
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bFDBranchStock : Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError by every catch block, so each exception that is thrown again carries
    ''' this module name and the name of the method that failed.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDBranchStock"
#Region "Class Property Variables"
    Private mvarAuto As Int32
    Private mvarFDAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarSchemeAlpha As String
    Private mvarSeries As String
    Private mvarStartingNo As Int32
    Private mvarEndingNo As Int32
    Private mvarDispatchOpr As Int32
    ''' <summary>
    ''' The four date fields are declared as Object so they can hold DBNull.Value as well as a date,
    ''' and FillProperties and FillRs keep a missing date as a database null.
    ''' </summary>
    Private mvarDispatchEntryDate As Object
    Private mvarDispatchAuthorised As Int16
    Private mvarStatus As Int16
    Private mvarDispatchSpr As Int32
    Private mvarDispatchAuthoDate As Object
    Private mvarReceivedOpr As Int32
    Private mvarReceivedEntryDate As Object
    Private mvarReceivedAuthorised As Int16
    Private mvarReceivedSpr As Int32
    Private mvarReceivedAuthoDate As Object
    Private mvarSeriesOver As Int16
    Private mvarSchemeCode As Int32
    ''' <summary>
    ''' Int64, unlike the Int32 range bounds, so this column's value is kept at full width when it
    ''' is copied in and out.
    ''' </summary>
    Private mvarLastReceiptNumber As Int64
#End Region
    ''' <summary>
    ''' IsValid replaces this with a new instance on every call, so the parameter row is read fresh
    ''' each time it validates.
    ''' </summary>
    Private MyBankPara As New bBankParameters
    ''' <summary>
    ''' Pipe-separated messages that later validation calls add to. Only IsValid's first check
    ''' assigns it instead of appending, so callers should clear it between attempts.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Shared row buffer for the object. GetRecord fills it, FillRs writes into its first row, and
    ''' InsertUpdateRecord saves it, so a load or an insert setup must come before FillRs runs.
    ''' </summary>
    Private rsMain As New DataTable
#Region "Class Properties"
    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property FDAuto() As Int32
        Get
            FDAuto = mvarFDAuto
        End Get
        Set(ByVal Value As Int32)
            mvarFDAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property SchemeAlpha() As String
        Get
            SchemeAlpha = mvarSchemeAlpha
        End Get
        Set(ByVal Value As String)
            mvarSchemeAlpha = Value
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

    Public Property StartingNo() As Int32
        Get
            StartingNo = mvarStartingNo
        End Get
        Set(ByVal Value As Int32)
            mvarStartingNo = Value
        End Set
    End Property

    Public Property EndingNo() As Int32
        Get
            EndingNo = mvarEndingNo
        End Get
        Set(ByVal Value As Int32)
            mvarEndingNo = Value
        End Set
    End Property

    Public Property DispatchOpr() As Int32
        Get
            DispatchOpr = mvarDispatchOpr
        End Get
        Set(ByVal Value As Int32)
            mvarDispatchOpr = Value
        End Set
    End Property

    Public Property DispatchEntryDate() As Object
        Get
            DispatchEntryDate = mvarDispatchEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarDispatchEntryDate = Value
        End Set
    End Property

    Public Property DispatchAuthorised() As Int16
        Get
            DispatchAuthorised = mvarDispatchAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarDispatchAuthorised = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property DispatchSpr() As Int32
        Get
            DispatchSpr = mvarDispatchSpr
        End Get
        Set(ByVal Value As Int32)
            mvarDispatchSpr = Value
        End Set
    End Property

    Public Property DispatchAuthoDate() As Object
        Get
            DispatchAuthoDate = mvarDispatchAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarDispatchAuthoDate = Value
        End Set
    End Property

    Public Property ReceivedOpr() As Int32
        Get
            ReceivedOpr = mvarReceivedOpr
        End Get
        Set(ByVal Value As Int32)
            mvarReceivedOpr = Value
        End Set
    End Property

    Public Property ReceivedEntryDate() As Object
        Get
            ReceivedEntryDate = mvarReceivedEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarReceivedEntryDate = Value
        End Set
    End Property

    Public Property ReceivedAuthorised() As Int16
        Get
            ReceivedAuthorised = mvarReceivedAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarReceivedAuthorised = Value
        End Set
    End Property

    Public Property ReceivedSpr() As Int32
        Get
            ReceivedSpr = mvarReceivedSpr
        End Get
        Set(ByVal Value As Int32)
            mvarReceivedSpr = Value
        End Set
    End Property

    Public Property ReceivedAuthoDate() As Object
        Get
            ReceivedAuthoDate = mvarReceivedAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarReceivedAuthoDate = Value
        End Set
    End Property

    Public Property SeriesOver() As Int16
        Get
            SeriesOver = mvarSeriesOver
        End Get
        Set(ByVal Value As Int16)
            mvarSeriesOver = Value
        End Set
    End Property

    Public Property SchemeCode() As Int32
        Get
            SchemeCode = mvarSchemeCode
        End Get
        Set(ByVal Value As Int32)
            mvarSchemeCode = Value
        End Set
    End Property

    Public Property LastReceiptNumber() As Int64
        Get
            LastReceiptNumber = mvarLastReceiptNumber
        End Get
        Set(ByVal Value As Int64)
            mvarLastReceiptNumber = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Reads only the first row. Integer columns that are DBNull become 0, string columns become
    ''' "", and date columns stay DBNull.Value, so later code cannot tell a stored 0 from a stored
    ''' null.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, so the row item is read even when it is null. Only
                ' the chosen value is assigned, and a non-null value is converted to the
                ' property's type on assignment.
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                FDAuto = IIf(IsDBNull(.Rows(0).Item("FDAuto")), 0, .Rows(0).Item("FDAuto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                SchemeAlpha = IIf(IsDBNull(.Rows(0).Item("SchemeAlpha")), "", .Rows(0).Item("SchemeAlpha"))
                Series = IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series"))
                StartingNo = IIf(IsDBNull(.Rows(0).Item("StartingNo")), 0, .Rows(0).Item("StartingNo"))
                EndingNo = IIf(IsDBNull(.Rows(0).Item("EndingNo")), 0, .Rows(0).Item("EndingNo"))
                DispatchOpr = IIf(IsDBNull(.Rows(0).Item("DispatchOpr")), 0, .Rows(0).Item("DispatchOpr"))
                DispatchEntryDate = IIf(IsDBNull(.Rows(0).Item("DispatchEntryDate")), DBNull.Value, .Rows(0).Item("DispatchEntryDate"))
                DispatchAuthorised = IIf(IsDBNull(.Rows(0).Item("DispatchAuthorised")), 0, .Rows(0).Item("DispatchAuthorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                DispatchSpr = IIf(IsDBNull(.Rows(0).Item("DispatchSpr")), 0, .Rows(0).Item("DispatchSpr"))
                DispatchAuthoDate = IIf(IsDBNull(.Rows(0).Item("DispatchAuthoDate")), DBNull.Value, .Rows(0).Item("DispatchAuthoDate"))
                ReceivedOpr = IIf(IsDBNull(.Rows(0).Item("ReceivedOpr")), 0, .Rows(0).Item("ReceivedOpr"))
                ReceivedEntryDate = IIf(IsDBNull(.Rows(0).Item("ReceivedEntryDate")), DBNull.Value, .Rows(0).Item("ReceivedEntryDate"))
                ReceivedAuthorised = IIf(IsDBNull(.Rows(0).Item("ReceivedAuthorised")), 0, .Rows(0).Item("ReceivedAuthorised"))
                ReceivedSpr = IIf(IsDBNull(.Rows(0).Item("ReceivedSpr")), 0, .Rows(0).Item("ReceivedSpr"))
                ReceivedAuthoDate = IIf(IsDBNull(.Rows(0).Item("ReceivedAuthoDate")), DBNull.Value, .Rows(0).Item("ReceivedAuthoDate"))
                SeriesOver = IIf(IsDBNull(.Rows(0).Item("SeriesOver")), 0, .Rows(0).Item("SeriesOver"))
                SchemeCode = IIf(IsDBNull(.Rows(0).Item("SchemeCode")), 0, .Rows(0).Item("SchemeCode"))
                LastReceiptNumber = IIf(IsDBNull(.Rows(0).Item("LastReceiptNumber")), 0, .Rows(0).Item("LastReceiptNumber"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties. Auto is never written back. Zero ids and numbers and empty strings
    ''' become DBNull, so StartingNo 0 is stored as null rather than 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("FDAuto") = IIf(FDAuto = 0, DBNull.Value, FDAuto)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("SchemeAlpha") = IIf(SchemeAlpha = "", DBNull.Value, SchemeAlpha)
                .Rows(0).Item("Series") = IIf(Series = "", DBNull.Value, Series)
                .Rows(0).Item("StartingNo") = IIf(StartingNo = 0, DBNull.Value, StartingNo)
                .Rows(0).Item("EndingNo") = IIf(EndingNo = 0, DBNull.Value, EndingNo)
                .Rows(0).Item("DispatchOpr") = IIf(DispatchOpr = 0, DBNull.Value, DispatchOpr)
                ' DBNull.Value is not Nothing, so a date that FillProperties loaded as DBNull
                ' passes through unchanged. Either way the column ends up null.
                .Rows(0).Item("DispatchEntryDate") = IIf(IsNothing(DispatchEntryDate), DBNull.Value, DispatchEntryDate)
                ' DispatchAuthorised, Status, ReceivedAuthorised, SeriesOver and SchemeCode are
                ' written as they are, so for these columns a value of 0 is stored as 0, not as
                ' null.
                .Rows(0).Item("DispatchAuthorised") = DispatchAuthorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("DispatchSpr") = IIf(DispatchSpr = 0, DBNull.Value, DispatchSpr)
                .Rows(0).Item("DispatchAuthoDate") = IIf(IsNothing(DispatchAuthoDate), DBNull.Value, DispatchAuthoDate)
                .Rows(0).Item("ReceivedOpr") = IIf(ReceivedOpr = 0, DBNull.Value, ReceivedOpr)
                .Rows(0).Item("ReceivedEntryDate") = IIf(IsNothing(ReceivedEntryDate), DBNull.Value, ReceivedEntryDate)
                .Rows(0).Item("ReceivedAuthorised") = ReceivedAuthorised
                .Rows(0).Item("ReceivedSpr") = IIf(ReceivedSpr = 0, DBNull.Value, ReceivedSpr)
                .Rows(0).Item("ReceivedAuthoDate") = IIf(IsNothing(ReceivedAuthoDate), DBNull.Value, ReceivedAuthoDate)
                .Rows(0).Item("SeriesOver") = SeriesOver
                .Rows(0).Item("SchemeCode") = SchemeCode
                .Rows(0).Item("LastReceiptNumber") = IIf(LastReceiptNumber = 0, DBNull.Value, LastReceiptNumber)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data class returns a row for the key. When it returns none, the
    ''' function gives the default False and leaves the properties as they were, although rsMain now
    ''' holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Int32, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As dFDBranchStock
        Try
            objData = New dFDBranchStock
            rsMain = objData.GetRecord(pAutoNo, "", Nothing)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For an insert, BranchCode, Series, StartingNo and EndingNo must be set before the call,
    ''' because the working date and the stock check depend on them. For an update, an earlier
    ''' successful GetRecord must have filled rsMain.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dFDBranchStock
        Try
            objData = New dFDBranchStock
            ' For an insert, rsMain is rebuilt from a lookup with key 0. The columns the new row
            ' needs then come from the table that lookup returns.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, Nothing)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The dispatch entry date comes from the branch's working date, not from the
                ' caller.
                DispatchEntryDate = FetchWorkingDate(BranchCode)
                ' This check also sets FDAuto from the matched stock record. When it fails, the
                ' function returns False before any row is added or saved, and ErrorStr says why.
                If Not IsValidWithHOStock() Then
                    InsertUpdateRecord = False
                    Exit Function
                End If
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' The result is the data class's own success flag. An update writes the row that the
            ' last GetRecord loaded, now with the current property values in it.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs every check rather than stopping at the first failure, so one call can report several
    ''' messages. IsValid reads only the property values and never touches the database row.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim IsFDStock As Int16
        Try
            IsValid = True
            MyBankPara = New bBankParameters
            ' When the bank parameter row cannot be read, IsFDStock stays 0, so SchemeAlpha is
            ' then not required.
            If MyBankPara.GetRecord Then
                IsFDStock = MyBankPara.FDStockInventoryInd
            End If
            If IsFDStock = 1 Then
                If SchemeAlpha = "" Then
                    IsValid = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0640") & "|"
                End If
            End If
            If Series = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0249") & "|"
            End If
            If StartingNo = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0641") & "|"
            End If
            If EndingNo = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0642") & "|"
            End If
            ' The order check runs only when both ends are positive, so a zero end is reported
            ' once by its own check, not again here. For example, 201 to 100 fails here.
            If StartingNo > 0 And EndingNo > 0 AndAlso StartingNo > EndingNo Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0460") & "|"
            End If
            ' The start must end in the digit 1 and the end in 0, so ranges cover whole tens. For
            ' example, 101 to 200 passes and holds 200 - 101 + 1 = 100 numbers. A StartingNo of 0
            ' fails this check as well as the zero check.
            If Not StartingNo Mod 10 = 1 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0458") & "|"
            End If
            If Not EndingNo Mod 10 = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0459") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Finds the bFDStock record by Series and StartingNo. The range is rejected when there is no
    ''' such record, when that record has SeriesOver = 1, or when the requested end goes past that
    ''' record's end. Each case appends its own message.
    ''' </summary>
    Private Function IsValidWithHOStock() As Boolean
        Dim objFDStock As bFDStock
        Try
            IsValidWithHOStock = True
            objFDStock = New bFDStock
            If objFDStock.GetRecordBySeries_No(Series, StartingNo, Nothing) Then
                FDAuto = objFDStock.Auto_Renamed
                If objFDStock.SeriesOver = 1 Then
                    IsValidWithHOStock = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0465") & "|"
                End If
                If EndingNo > objFDStock.EndingNo Then
                    IsValidWithHOStock = False
                    ' The message is formatted with the limit that was exceeded. For example, a
                    ' branch range that asks for an end of 600 against a stock record that ends at
                    ' 500 adds a message containing 500.
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0466"), objFDStock.EndingNo) & "|"
                End If
            Else
                IsValidWithHOStock = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0467") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidWithHOStock", g_modName)
        Finally
            objFDStock = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both lists return Nothing for a missing table and for an empty one, never an empty table, so
    ''' callers only need to check for Nothing. The indicator arguments go to the data class
    ''' unchanged.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchId As Int32, ByVal pDispRecdInd As Int16) As DataTable
        Dim objData As dFDBranchStock
        Dim rsRecord As New DataTable
        Try
            objData = New dFDBranchStock
            rsRecord = objData.GetListForAuthorisation(pBranchId, pDispRecdInd)
            If Not rsRecord Is Nothing Then
                If rsRecord.Rows.Count <> 0 Then
                    GetListForAuthorisation = rsRecord
                Else
                    GetListForAuthorisation = Nothing
                End If
            Else
                GetListForAuthorisation = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            rsRecord = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' DDPOFD defaults to 3 when the caller leaves it out, and that value is passed to the data
    ''' class as it is.
    ''' </summary>
    Public Function GetListToMarkReceived(ByVal pBranchId As Int32, Optional ByVal DDPOFD As Integer = 3) As DataTable
        Dim objData As dFDBranchStock
        Dim rsRecord As New DataTable
        Try
            objData = New dFDBranchStock
            rsRecord = objData.GetListToMarkReceived(pBranchId, DDPOFD)
            If Not rsRecord Is Nothing Then
                If rsRecord.Rows.Count <> 0 Then
                    GetListToMarkReceived = rsRecord
                Else
                    GetListToMarkReceived = Nothing
                End If
            Else
                GetListToMarkReceived = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReceived", g_modName)
        Finally
            rsRecord = Nothing
            objData = Nothing
        End Try
    End Function

    'new function for submitting the mark as stock received
    Public Function MarkAsStockReceived(ByVal pAutoNo As Int32, ByVal pOpr As Int32) As Boolean
        ' Does nothing and returns the default False when the record is not found. Otherwise it
        ' stamps the branch working date and the operator, then saves through the update path of
        ' InsertUpdateRecord.
        Try
            If GetRecord(pAutoNo, Nothing) Then
                ReceivedEntryDate = FetchWorkingDate(BranchCode)
                ReceivedOpr = pOpr
                MarkAsStockReceived = InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsStockReceived", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pDispRecd 1 stamps the dispatch authorisation fields and 2 stamps the receive fields. Any
    ''' other value changes neither, but the row is still saved. A reject also sets the authorised
    ''' flag to 1 and then sets Status to 9, while a pass leaves Status as it is.
    ''' </summary>
    Public Function PassReject(ByVal pDispRecd As Int16, ByVal pAutoNo As Int32, ByVal pSpr As Int32, ByVal pPassRej As EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            If GetRecord(pAutoNo, Nothing) Then
                If pDispRecd = 1 Then '------ DISPATCH RECORD
                    DispatchAuthoDate = FetchWorkingDate(BranchCode)
                    DispatchAuthorised = 1
                    DispatchSpr = pSpr
                End If
                If pDispRecd = 2 Then '------ RECEIVE RECORD
                    ReceivedAuthoDate = FetchWorkingDate(BranchCode)
                    ReceivedAuthorised = 1
                    ReceivedSpr = pSpr
                End If
                ' The enum argument is compared with the plain number 2, so this branch depends on
                ' the reject member of TransactionPassRejectEnum having the value 2.
                If pPassRej = 2 Then
                    'when reject the status is set as 9
                    Status = 9
                End If
                PassReject = InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Both receipt checks only return the data class's answer for the branch, the series and the
    ''' number, and they add nothing to ErrorStr.
    ''' </summary>
    Public Function IsReceiptAlphaNumberValid(ByVal pBranchCode As Integer, ByVal pReceiptAlpha As String, ByVal pReceiptNumber As Integer) As Boolean
        Dim objData As dFDBranchStock
        Try
            objData = New dFDBranchStock
            IsReceiptAlphaNumberValid = objData.IsReceiptAlphaNumberValid(pBranchCode, pReceiptAlpha, pReceiptNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReceiptAlphaNumberValid", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function IsReceiptAlphaNumberLast(ByVal pBranchCode As Integer, ByVal pReceiptAlpha As String, ByVal pReceiptNumber As Integer) As Boolean
        Dim objData As dFDBranchStock
        Try
            objData = New dFDBranchStock
            IsReceiptAlphaNumberLast = objData.IsReceiptAlphaNumberLast(pBranchCode, pReceiptAlpha, pReceiptNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReceiptAlphaNumberLast", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works on its own table from the data class, not on rsMain, so the object's properties and
    ''' loaded row are left unchanged. A missing or empty result adds Msg0643, a series already
    ''' marked over adds Msg0644, and a failed save adds Msg0645.
    ''' </summary>
    Public Function MarkAsStockOver(ByVal pBranchCode As Integer, ByVal pReceiptAlpha As String, ByVal pReceiptNumber As Integer) As Boolean
        Dim objData As dFDBranchStock
        Dim rsRecord As New DataTable
        Try
            objData = New dFDBranchStock
            rsRecord = objData.GetRecToMarkAsStockOver(pBranchCode, pReceiptAlpha, pReceiptNumber)
            If rsRecord Is Nothing Then
                MarkAsStockOver = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0643") & "|"
            Else
                If rsRecord.Rows.Count = 0 Then
                    MarkAsStockOver = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0643") & "|"
                Else
                    If rsRecord.Rows(0).Item("SeriesOver") = 1 Then
                        MarkAsStockOver = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0644") & "|"
                    Else
                        ' Only the SeriesOver column of the first returned row is changed before
                        ' that same table is saved back.
                        rsRecord.Rows(0).Item("SeriesOver") = 1
                        If objData.InsertUpdateRecord(rsRecord) Then
                            MarkAsStockOver = True
                        Else
                            MarkAsStockOver = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0645") & "|"
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsStockOver", g_modName)
        Finally
            rsRecord = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' On success, the two ByRef arguments receive the Series and StartingNo of the first row
    ''' returned. On False they keep the values the caller passed in.
    ''' </summary>
    Public Function GetNextAvailableSeriesForBranchScheme(ByVal pBranchCode As Integer, ByVal pSchemeType As Short, ByRef pRefReceiptAlpha As String, ByRef pRefReceiptNumber As Integer) As Boolean
        Dim objData As dFDBranchStock
        Dim rsRecord As New DataTable
        Try
            objData = New dFDBranchStock
            rsRecord = objData.GetNextAvailableSeriesForBranchScheme(pBranchCode, pSchemeType)
            If rsRecord Is Nothing Then
                Return False
            ElseIf rsRecord.Rows.Count = 0 Then
                Return False
            End If
            pRefReceiptAlpha = rsRecord.Rows(0).Item("Series")
            pRefReceiptNumber = rsRecord.Rows(0).Item("StartingNo")
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAvailableSeriesForBranchScheme", g_modName)
        Finally
            objData = Nothing
            rsRecord = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls the same data lookup that GetRecord uses, with the scheme as the first argument and
    ''' the caller's query text, and returns the table as it comes, with no check for empty or
    ''' Nothing.
    ''' </summary>
    Public Function GetListByScheme(ByVal pScheme As Int32, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim objData As dFDBranchStock
        Try
            objData = New dFDBranchStock
            GetListByScheme = objData.GetRecord(pScheme, sQuery, Nothing)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByScheme", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
