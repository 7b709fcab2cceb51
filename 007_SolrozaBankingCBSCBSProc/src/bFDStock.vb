' Keeps one stock record in property fields: a series with its starting and ending numbers, plus
' scheme, status and authorisation values. The properties mirror the first row of a DataTable held
' in rsMain. GetRecord and GetRecordBySeries_No load that table from a dFDStock data object and
' copy the row into the properties through FillProperties. InsertUpdateRecord copies the
' properties back through FillRs and hands the table to the data object. IsValid is meant to run
' before saving and collects its messages in ErrorStr, and PassReject reloads a record, stamps the
' supervisor's decision and saves it as an update.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bFDStock
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDStock"

    Private mvarAuto As Integer
    Private mvarSchemeAlpha As String
    Private mvarSeries As String
    Private mvarStartingNo As Integer
    Private mvarEndingNo As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Typed Object rather than Date so that it can hold DBNull.Value when the column is null.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarAuthoDate As Object
    Private mvarSeriesOver As Short
    Private mvarSchemeCode As Integer

    Private MyBankPara As bBankParameters

    Public ErrorStr As String

    ''' <summary>
    ''' Starts empty and is replaced on every load, so it holds whichever record was read last.
    ''' FillRs writes to row 0, so the table must have at least one row before a save.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property SchemeAlpha() As String
        Get
            Return mvarSchemeAlpha
        End Get
        Set(ByVal Value As String)
            mvarSchemeAlpha = Value
        End Set
    End Property

    Public Property Series() As String
        Get
            Return mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property StartingNo() As Integer
        Get
            Return mvarStartingNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartingNo = Value
        End Set
    End Property

    Public Property EndingNo() As Integer
        Get
            Return mvarEndingNo
        End Get
        Set(ByVal Value As Integer)
            mvarEndingNo = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property AuthoDate() As Object
        Get
            Return mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    Public Property SeriesOver() As Short
        Get
            Return mvarSeriesOver
        End Get
        Set(ByVal Value As Short)
            mvarSeriesOver = Value
        End Set
    End Property

    Public Property SchemeCode() As Integer
        Get
            Return mvarSchemeCode
        End Get
        Set(ByVal Value As Integer)
            mvarSchemeCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 into the properties, so callers run it only after checking that the table has
    ''' rows. Null columns become 0 or "", and the two date columns keep DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                SchemeAlpha = IIf(IsDBNull(.Rows(0).Item("SchemeAlpha")), "", .Rows(0).Item("SchemeAlpha"))
                Series = IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series"))
                StartingNo = IIf(IsDBNull(.Rows(0).Item("StartingNo")), 0, .Rows(0).Item("StartingNo"))
                EndingNo = IIf(IsDBNull(.Rows(0).Item("EndingNo")), 0, .Rows(0).Item("EndingNo"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
                AuthoDate = IIf(IsDBNull(.Rows(0).Item("AuthoDate")), DBNull.Value, .Rows(0).Item("AuthoDate"))
                SeriesOver = IIf(IsDBNull(.Rows(0).Item("SeriesOver")), 0, .Rows(0).Item("SeriesOver"))
                SchemeCode = IIf(IsDBNull(.Rows(0).Item("SchemeCode")), 0, .Rows(0).Item("SchemeCode"))
            End With
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the properties into row 0. An empty string, or an Integer equal to Nothing (that is,
    ''' 0), is stored as DBNull; for example, StartingNo 0 is saved as null. Authorised, Status,
    ''' SeriesOver and SchemeCode are written as they are, so 0 stays 0. Auto is never written back.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0).Item("SchemeAlpha") = IIf(SchemeAlpha = "", DBNull.Value, SchemeAlpha)
                .Rows(0).Item("Series") = IIf(Series = "", DBNull.Value, Series)
                .Rows(0).Item("StartingNo") = IIf(StartingNo = Nothing, DBNull.Value, StartingNo)
                .Rows(0).Item("EndingNo") = IIf(EndingNo = Nothing, DBNull.Value, EndingNo)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = Nothing, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = Nothing, DBNull.Value, Supervisor)
                ' IsNothing is False for DBNull.Value, so a date loaded as null is written back as
                ' DBNull unchanged.
                .Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
                .Rows(0).Item("AuthoDate") = IIf(IsNothing(AuthoDate), DBNull.Value, AuthoDate)
                .Rows(0).Item("SeriesOver") = SeriesOver
                .Rows(0).Item("SchemeCode") = SchemeCode
            End With
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try

    End Sub


    ''' <summary>
    ''' A non-zero row count converts to True. With no rows the function falls through and returns
    ''' the Boolean default False, and the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean

        Dim ldata As dFDStock
        Try
            ldata = New dFDStock
            rsMain = ldata.GetRecord(pAutoNo)

            If (rsMain.Rows.Count) Then
                FillProperties()
                Return True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        Finally
            ldata = Nothing
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim ldata As dFDStock
        Dim ErrCode As Integer
        Try
            ldata = New dFDStock

            ' For an insert, the table is reloaded with key 0 so that NewRow below builds a row
            ' with the columns the data layer returns.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0)
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' EntryDate is set before FillRs runs, so the working date is written into the new
                ' row.
                EntryDate = gWorkingDateOfHO()
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' For an update, rsMain must still hold the row loaded by GetRecord or
            ' GetRecordBySeries_No, because FillRs writes into row 0.
            FillRs()
            ErrCode = ldata.InsertUpdateRecord(rsMain)

            If ErrCode = 0 Then

            End If
            ' The integer code converts to Boolean on return: 0 becomes False and any other value
            ' becomes True.
            Return ErrCode

        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        Finally
            ldata = Nothing
        End Try

    End Function

    Public Function IsValid() As Boolean

        Dim ldata As dFDStock
        Dim blnFDStockInventoryInd As Short
        Try
            ' The result starts True and any failing check turns it False. Each message is
            ' appended with a "|" separator, so one call can report several failures together.
            IsValid = True
            ErrorStr = ""
            MyBankPara = New bBankParameters
            ldata = New dFDStock

            ' If the bank parameters cannot be read, the indicator stays 0 and the scheme alpha
            ' check is skipped.
            If MyBankPara.GetRecord Then
                blnFDStockInventoryInd = MyBankPara.FDStockInventoryInd
            End If

            'Validations
            If blnFDStockInventoryInd = 1 Then
                If SchemeAlpha = "" Then
                    IsValid = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0640") & "|" 'Enter Scheme Alpha
                End If
            End If

            If Series = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|" 'Enter Series
            End If

            ' For an Integer, Nothing means 0, so an unset or zero number counts as missing.
            If StartingNo = Nothing Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0641") & "|" 'Enter Starting No
            End If

            If EndingNo = Nothing Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0642") & "|" 'Enter Ending No
            End If

            ' The order check runs only when both numbers are given, which avoids a second message
            ' for a missing number.
            If StartingNo > 0 And EndingNo > 0 Then
                If StartingNo > EndingNo Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0460") & "|" 'Ending No has to be Greater than Or equal to Starting No
            End If
            End If

            ' A valid block therefore runs from a number ending in 1 to one ending in 0; for
            ' example, 101 to 200 passes both checks. A starting number of 0 gives 0 Mod 10 = 0,
            ' so it fails here as well as in the missing check.
            If (StartingNo Mod 10) <> 1 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0458") & "|" 'Remainder on Dividing Starting No. by 10 should be 1
            End If

            If (EndingNo Mod 10) <> 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0459") & "|" 'Remainder on Dividing Ending No. by 10 should be 0
            End If

            ' The duplicate lookup runs only when the series and both numbers are present.
            If Series <> "" And StartingNo > 0 And EndingNo > 0 Then
                If ldata.isDuplicateEntry(Series, StartingNo, EndingNo) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0667") & "|" 'Duplicate Entry Not Allowed
                End If
            End If

            Exit Function
        Catch exc As Exception
            Throw LANVOVEXError(exc, "IsValid", g_modName)
        Finally
            ldata = Nothing
        End Try

    End Function

    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim ldata As dFDStock

        Try
            ldata = New dFDStock
            ' The table from the data layer is returned unchanged. Both filters default to 0 when
            ' they are omitted.
            Return ldata.GetListForAuthorisation(pBranchCode, pSpr)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListForAuthorisation", g_modName)
        Finally
            ldata = Nothing
        End Try

    End Function

    Public Function GetRecordBySeries_No(ByVal pSeries As String, ByVal pStartNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim ldata As dFDStock
        Try
            ldata = New dFDStock
            ' Loads by series and starting number, with the same row check and property fill as
            ' GetRecord, and returns False when nothing matches.
            rsMain = ldata.GetRecordBySeries_No(pSeries, pStartNo, Nothing)
            If (rsMain.Rows.Count) Then
                FillProperties()
                Return True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecordBySeries_No", g_modName)
        Finally
            ldata = Nothing
        End Try

    End Function

    Public Function GetValidSeriesList() As DataTable

        Dim ldata As dFDStock
        Dim dtValidSeries As New DataTable

        Try
            ldata = New dFDStock
            dtValidSeries = ldata.GetValidSeriesList
            ' Both a null table and an empty table give Nothing, so callers only need to test for
            ' Nothing.
            If (Not dtValidSeries Is Nothing) Then
                If (dtValidSeries.Rows.Count > 0) Then
                    Return dtValidSeries
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetValidSeriesList", g_modName)
        Finally
            ' Clearing the local variable in Finally does not affect the table already returned to
            ' the caller.
            dtValidSeries = Nothing
            ldata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' To check stock in local branch or HO (based upon ChkFromHoStock flag)
    ''' </summary>
    ''' <returns>True When Stock is available otherwise False</returns>
    Public Function CheckFDSTock(ByVal blnChkFromHOStock As Boolean, ByVal lgBranchId As Integer, _
               ByVal strAlpha As String, ByVal lgInstrumentNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim ldata As dFDStock
        Dim blnRtnVal As Boolean

        Try
            ldata = New dFDStock
            ' The data layer's answer is returned unchanged.
            blnRtnVal = ldata.CheckFDStock(blnChkFromHOStock, lgBranchId, strAlpha, lgInstrumentNo)

            Return blnRtnVal
        Catch exc As Exception
            Throw LANVOVEXError(exc, "CheckFDSTock", g_modName)
        Finally
            ldata = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns False without saving when no record matches pAutoNo.
    ''' </summary>
    Public Function PassReject(ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pPassRej As EnumClass.TransactionPassRejectEnum) As Boolean

        Try
            If (GetRecord(pAutoNo)) Then
                ' Passing and rejecting both set Authorised to 1, the supervisor and the
                ' authorisation date. Only a reject also changes Status, to 9; otherwise Status
                ' keeps its loaded value.
                AuthoDate = FetchWorkingDate(0)
                Supervisor = pSpr
                Authorised = 1

                If (pPassRej = EnumClass.TransactionPassRejectEnum.Reject) Then
                    Status = 9
                End If

                ' Saves as an update, which reuses the row that GetRecord has just loaded into
                ' rsMain.
                Return Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "PassReject", g_modName)
        End Try

    End Function

End Class
