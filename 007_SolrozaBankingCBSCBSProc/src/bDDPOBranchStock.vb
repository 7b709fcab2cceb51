' Keeps one branch-level stock record in memory, loads and saves it through dDDPOBranchStock, and
' checks it against the head office stock record held by bDDPOStock. GetRecord loads a row into
' rsMain and copies its columns into the private fields through FillProperties. Callers then set
' properties, call IsValid, and save with InsertUpdateRecord, which writes the fields back through
' FillRs. PassReject and MarkAsStockReceived each reload a record by its number, stamp dates and
' operators for the current step, and save it in Update mode. Failed checks append pipe-separated
' messages to ErrorStr instead of throwing.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

Public Class bDDPOBranchStock
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDDPOBranchStock"


    Private mvarAuto As Integer
    Private mvarDDPOAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarDDPOInd As Short
    Private mvarSeries As String
    Private mvarStartingNo As Integer
    Private mvarEndingNo As Integer
    Private mvarDispatchOpr As Integer
    ''' <summary>
    ''' The date fields are typed Object so they can hold DBNull.Value as loaded from the row as
    ''' well as a date.
    ''' </summary>
    Private mvarDispatchEntryDate As Object
    Private mvarDispatchAuthorised As Short
    Private mvarStatus As Short
    Private mvarDispatchSpr As Integer
    Private mvarDispatchAuthoDate As Object
    Private mvarReceivedOpr As Integer
    Private mvarReceivedEntryDate As Object
    Private mvarReceivedAuthorised As Short
    Private mvarReceivedSpr As Integer
    Private mvarReceivedAuthoDate As Object
    Private mvarSeriesOver As Short

    ''' <summary>
    ''' Collects validation messages, each ended by "|", from IsValid and IsValidWithHOStock;
    ''' nothing in this class clears it, so messages from earlier calls stay in front of new ones.
    ''' </summary>
    Public ErrorStr As String
    Public BranchName As String

    ''' <summary>
    ''' Working copy of the record, shared by GetRecord, FillProperties, FillRs and
    ''' InsertUpdateRecord; FillProperties and FillRs read and write only Rows(0), so a row must
    ''' already be present before either is called.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property DDPOAuto() As Integer
        Get
            DDPOAuto = mvarDDPOAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDDPOAuto = Value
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
    Public Property DDPOInd() As Short
        Get
            DDPOInd = mvarDDPOInd
        End Get
        Set(ByVal Value As Short)
            mvarDDPOInd = Value
        End Set
    End Property
    Public Property Series() As String
        Get
            ' Appending "" makes an unset (Nothing) series read as an empty string, which is what
            ' the Series = "" check in IsValid relies on.
            Series = mvarSeries & ""
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property
    Public Property StartingNo() As Integer
        Get
            StartingNo = mvarStartingNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartingNo = Value
        End Set
    End Property
    Public Property EndingNo() As Integer
        Get
            EndingNo = mvarEndingNo
        End Get
        Set(ByVal Value As Integer)
            mvarEndingNo = Value
        End Set
    End Property
    Public Property DispatchOpr() As Integer
        Get
            DispatchOpr = mvarDispatchOpr
        End Get
        Set(ByVal Value As Integer)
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
    Public Property DispatchAuthorised() As Short
        Get
            DispatchAuthorised = mvarDispatchAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarDispatchAuthorised = Value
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
    Public Property DispatchSpr() As Integer
        Get
            DispatchSpr = mvarDispatchSpr
        End Get
        Set(ByVal Value As Integer)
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
    Public Property ReceivedOpr() As Integer
        Get
            ReceivedOpr = mvarReceivedOpr
        End Get
        Set(ByVal Value As Integer)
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
    Public Property ReceivedAuthorised() As Short
        Get
            ReceivedAuthorised = mvarReceivedAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarReceivedAuthorised = Value
        End Set
    End Property
    Public Property ReceivedSpr() As Integer
        Get
            ReceivedSpr = mvarReceivedSpr
        End Get
        Set(ByVal Value As Integer)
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
    Public Property SeriesOver() As Short
        Get
            SeriesOver = mvarSeriesOver
        End Get
        Set(ByVal Value As Short)
            mvarSeriesOver = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try

            With rsMain
                ' Null integer and flag columns become 0 and a null Series becomes "", while the
                ' four date columns keep DBNull.Value. An empty rsMain makes the Rows(0) access
                ' throw, and the catch below wraps that error.
                Auto_Renamed = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto")))
                DDPOAuto = CInt(IIf(IsDBNull(.Rows(0).Item("DDPOAuto")), 0, .Rows(0).Item("DDPOAuto")))
                BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
                DDPOInd = CShort(IIf(IsDBNull(.Rows(0).Item("DDPOInd")), 0, .Rows(0).Item("DDPOInd")))
                Series = CStr(IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series")))
                StartingNo = CInt(IIf(IsDBNull(.Rows(0).Item("StartingNo")), 0, .Rows(0).Item("StartingNo")))
                EndingNo = CInt(IIf(IsDBNull(.Rows(0).Item("EndingNo")), 0, .Rows(0).Item("EndingNo")))
                DispatchOpr = CInt(IIf(IsDBNull(.Rows(0).Item("DispatchOpr")), 0, .Rows(0).Item("DispatchOpr")))
                DispatchEntryDate = IIf(IsDBNull(.Rows(0).Item("DispatchEntryDate")), DBNull.Value, .Rows(0).Item("DispatchEntryDate"))
                DispatchAuthorised = CShort(IIf(IsDBNull(.Rows(0).Item("DispatchAuthorised")), 0, .Rows(0).Item("DispatchAuthorised")))
                Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))
                DispatchSpr = CInt(IIf(IsDBNull(.Rows(0).Item("DispatchSpr")), 0, .Rows(0).Item("DispatchSpr")))
                DispatchAuthoDate = IIf(IsDBNull(.Rows(0).Item("DispatchAuthoDate")), DBNull.Value, .Rows(0).Item("DispatchAuthoDate"))
                ReceivedOpr = CInt(IIf(IsDBNull(.Rows(0).Item("ReceivedOpr")), 0, .Rows(0).Item("ReceivedOpr")))
                ReceivedEntryDate = IIf(IsDBNull(.Rows(0).Item("ReceivedEntryDate")), DBNull.Value, .Rows(0).Item("ReceivedEntryDate"))
                ReceivedAuthorised = CShort(IIf(IsDBNull(.Rows(0).Item("ReceivedAuthorised")), 0, .Rows(0).Item("ReceivedAuthorised")))
                ReceivedSpr = CInt(IIf(IsDBNull(.Rows(0).Item("ReceivedSpr")), 0, .Rows(0).Item("ReceivedSpr")))
                ReceivedAuthoDate = IIf(IsDBNull(.Rows(0).Item("ReceivedAuthoDate")), DBNull.Value, .Rows(0).Item("ReceivedAuthoDate"))
                SeriesOver = CShort(IIf(IsDBNull(.Rows(0).Item("SeriesOver")), 0, .Rows(0).Item("SeriesOver")))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()


        Try
            With rsMain

                ' Writes the fields back in the reverse mapping: zero ids go back as DBNull.Value,
                ' while StartingNo, EndingNo and the status and authorisation flags are written as
                ' held. Auto is not written, so the row keeps its own key.
                .Rows(0).Item("DDPOAuto") = IIf(DDPOAuto = 0, DBNull.Value, DDPOAuto)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("DDPOInd") = IIf(DDPOInd = 0, DBNull.Value, DDPOInd)
                .Rows(0).Item("Series") = IIf(Series = "", "", Series)
                .Rows(0).Item("StartingNo") = StartingNo
                .Rows(0).Item("EndingNo") = EndingNo
                .Rows(0).Item("DispatchOpr") = IIf(DispatchOpr = 0, DBNull.Value, DispatchOpr)
                .Rows(0).Item("DispatchEntryDate") = DispatchEntryDate
                .Rows(0).Item("DispatchAuthorised") = DispatchAuthorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("DispatchSpr") = IIf(DispatchSpr = 0, DBNull.Value, DispatchSpr)
                ' A date property still holding Nothing is stored as DBNull.Value; a date loaded
                ' as DBNull by FillProperties passes through unchanged.
                .Rows(0).Item("DispatchAuthoDate") = IIf(IsNothing(DispatchAuthoDate), DBNull.Value, DispatchAuthoDate)
                .Rows(0).Item("ReceivedOpr") = IIf(ReceivedOpr = 0, DBNull.Value, ReceivedOpr)
                .Rows(0).Item("ReceivedEntryDate") = IIf(IsNothing(ReceivedEntryDate), DBNull.Value, ReceivedEntryDate)
                .Rows(0).Item("ReceivedAuthorised") = ReceivedAuthorised
                .Rows(0).Item("ReceivedSpr") = IIf(ReceivedSpr = 0, DBNull.Value, ReceivedSpr)
                .Rows(0).Item("ReceivedAuthoDate") = IIf(IsNothing(ReceivedAuthoDate), DBNull.Value, ReceivedAuthoDate)
                .Rows(0).Item("SeriesOver") = SeriesOver
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAutoNo As Integer, Optional dt As DataTable = Nothing) As Boolean

        Dim obj As New dDDPOBranchStock
        Try
            obj = New dDDPOBranchStock
            ' Passes pAutoNo and the optional dt on to the data class, leaving its second
            ' parameter at its default; the table it returns replaces rsMain.
            rsMain = obj.GetRecord(pAutoNo, , dt)
            ' With no matching row, the function returns its default of False and every property
            ' keeps its previous value.
            If rsMain.Rows.Count <> 0 Then


                FillProperties()
                ' BranchName comes from the branch code just read, so it follows the loaded record
                ' rather than whatever was set before.
                BranchName = gBranchName(BranchCode)
                GetRecord = True
                Exit Function
            End If

            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try

            Dim obj As New dDDPOBranchStock

            ' Insert mode always starts from a fresh table filled by GetRecord(0). A new row is
            ' then added, and FillRs lands on it only if that lookup left the table without rows.
            ' Update mode reuses the row left in rsMain by an earlier GetRecord.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' On insert, the entry date is always the branch working date, overriding any
                ' value the caller set.
                DispatchEntryDate = FetchWorkingDate(BranchCode)
                ' Called here for its effect of setting DDPOAuto from the matching head office
                ' record before FillRs copies it into the row; its Boolean result is not checked
                ' on this path.
                IsValidWithHOStock()

                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()

            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)


            obj = Nothing
            ' After a successful save the properties are re-read from rsMain, so they match the
            ' row as it stands after the data class has processed it.
            If InsertUpdateRecord = True Then FillProperties()

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function IsValid() As Boolean
        Dim obj As New dDDPOBranchStock
        Dim objBranchMaster As New bBranchMaster
        Try
            IsValid = True

            ' Every check below runs even after an earlier one fails, so one call can report
            ' several problems at once in ErrorStr. A zero BranchCode skips the branch master
            ' lookup.
            If ((BranchCode = 0)) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0456") & "|"
                IsValid = False
            Else

                If objBranchMaster.GetRecord(BranchCode) Then
                    BranchName = objBranchMaster.Name
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0190") & "|"
                    IsValid = False
                End If
            End If

            If Series = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
                IsValid = False
            End If

            If StartingNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0250") & "|"
                IsValid = False
            End If

            If EndingNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0457") & "|"
                IsValid = False
            End If

            ' A range must cover whole blocks of ten, starting on a number ending in 1 and
            ' finishing on one ending in 0. For example, 1001 to 1100 passes, since 1001 Mod 10 =
            ' 1 and 1100 Mod 10 = 0, giving 100 numbers. A range of 1000 to 1100 fails this check.
            If StartingNo Mod 10 <> 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0458") & "|"
                IsValid = False
            End If

            If EndingNo Mod 10 <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0459") & "|"
                IsValid = False
            End If

            ' Together with the two Mod checks, a range that passes here always holds a multiple
            ' of ten numbers, because EndingNo - StartingNo + 1 is then divisible by 10.
            If StartingNo > EndingNo Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0460") & "|"
                IsValid = False
            End If


            ' Adds its own message to ErrorStr and also sets DDPOAuto as a side effect, before the
            ' duplicate checks run.
            If Not IsValidWithHOStock() Then
                IsValid = False
            End If


            ' The same range is checked twice with the same arguments, once against this branch's
            ' existing entries and once against other branches, each failure adding its own
            ' message.
            If obj.isDuplicateEntryForSameBr(BranchCode, DDPOInd, Series, StartingNo, EndingNo) = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0461") & "|"
                IsValid = False
            End If
            If obj.isDuplicateEntryForOtherBr(BranchCode, DDPOInd, Series, StartingNo, EndingNo) = True Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0462") & "|"
                IsValid = False
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    Public Function GetListForAuthorisation(ByVal pBranchId As Integer, ByVal pDispRecdInd As Short, ByVal pDDPOInd As Short) As DataTable

        Dim obj As New dDDPOBranchStock
        Dim dt As New DataTable

        Try
            obj = New dDDPOBranchStock
            dt = obj.GetListForAuthorisation(pBranchId, pDispRecdInd, pDDPOInd)
            ' An empty result is returned as Nothing instead of an empty table, so callers must
            ' test for Nothing before using the rows.
            If dt.Rows.Count <> 0 Then
                GetListForAuthorisation = dt
                Exit Function
            End If
            GetListForAuthorisation = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' pDispRecd selects the stage being authorised: 1 stamps the dispatch date, flag and
    ''' supervisor, and 2 stamps the received ones. Any other value changes only Status, and only on
    ''' a reject.
    ''' </summary>
    Public Function PassReject(ByVal pDispRecd As Short, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pPassRej As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            ' If no record matches pAutoNo, the function returns its default of False without
            ' saving anything.
            If Me.GetRecord(pAutoNo) Then

                If pDispRecd = 1 Then
                    DispatchAuthoDate = FetchWorkingDate(BranchCode)
                    DispatchAuthorised = 1
                    DispatchSpr = pSpr
                End If

                If pDispRecd = 2 Then

                    ReceivedAuthoDate = FetchWorkingDate(BranchCode)
                    ReceivedAuthorised = 1
                    ReceivedSpr = pSpr
                End If

                If pPassRej = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ' A rejected record gets Status 9, the same value that IsValidWithHOStock
                    ' treats as deleted when it sees it on a head office record.
                    Me.Status = 9
                End If
                Return Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)


        End Try
    End Function

    ''' <summary>
    ''' Records only who entered the receipt and the branch working date. ReceivedAuthorised stays
    ''' as loaded until PassReject is called with pDispRecd = 2.
    ''' </summary>
    Public Function MarkAsStockReceived(ByVal pAutoNo As Integer, ByVal pOpr As Integer, ByVal DDPOInd As Short) As Boolean

        Try
            If Me.GetRecord(pAutoNo) Then

                ReceivedEntryDate = FetchWorkingDate(BranchCode)
                ReceivedOpr = pOpr

                Return InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsStockReceived", g_modName)


        End Try
    End Function

    Public Function GetListToMarkReceived(ByVal pBranchId As Integer, ByVal pDDPOInd As Short) As DataTable
        Dim obj As New dDDPOBranchStock
        Dim dt As New DataTable
        Try
            obj = New dDDPOBranchStock
            dt = obj.GetListToMarkReceived(pBranchId, pDDPOInd)
            obj = Nothing
            ' Unlike GetListForAuthorisation, the table is returned even when it has no rows.
            GetListToMarkReceived = dt

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReceived", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the head office record by DDPOInd, Series and StartingNo. It stops at the first
    ''' failed check, in this order: deleted (Status 9), unauthorised, series exhausted, and ending
    ''' number beyond the head office range. Each failure appends one message and returns False.
    ''' </summary>
    Private Function IsValidWithHOStock() As Boolean
        Dim objHOStock As New bDDPOStock
        Try
            IsValidWithHOStock = True
            objHOStock = New bDDPOStock
            If objHOStock.GetRecordBySeries_No(DDPOInd, Series, StartingNo) = True Then
                ' DDPOAuto is copied as soon as a head office record is found, before the checks,
                ' so it stays set even when a later check fails.
                DDPOAuto = objHOStock.Auto_Renamed
                ' Check if series is deleted at HO
                If objHOStock.Status = 9 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0463") & "|"
                    Return False
                End If

                ' Check if series is uauthorised at HO
                If objHOStock.Authorised = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0464") & "|"
                    Return False
                End If

                ' Check if series is max instrument number reached at HO
                If objHOStock.SeriesOver = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0465") & "|"
                    Return False
                End If

                'Check if the given instrument no.'s ending no. <= ending no at HO
                If EndingNo <= objHOStock.EndingNo Then
                Else
                    ' The message is formatted with the head office ending number. For example,
                    ' with a head office ending number of 5000, a branch EndingNo of 5010 fails
                    ' here, while 5000 or less passes.
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0466"), objHOStock.EndingNo) & "|"
                    Return False
                End If
            Else

                'Check if series exists at head office stock
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0467") & "|"
                ' A series that is missing at head office also fails, leaving DDPOAuto at its
                ' previous value.
                Return False
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidWithHOStock", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' A pass-through to the data class; lgRtnAuto and lgRtnEndingNo are ByRef outputs filled by
    ''' dDDPOBranchStock for the series that matches pInstrNo in the given branch.
    ''' </summary>
    Public Function GetEndingNoForBr_Series(ByVal pBranchId As Integer, ByVal pDDPOInd As Short, ByVal pSeries As String, ByVal pInstrNo As Integer, ByRef lgRtnAuto As Long, ByRef lgRtnEndingNo As Long) As Boolean
        Dim obj As New dDDPOBranchStock

        Try
            obj = New dDDPOBranchStock
            GetEndingNoForBr_Series = obj.GetEndingNoForBr_Series(pBranchId, pDDPOInd, pSeries, pInstrNo, lgRtnAuto, lgRtnEndingNo)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEndingNoForBr_Series", g_modName)
        End Try
    End Function

End Class
