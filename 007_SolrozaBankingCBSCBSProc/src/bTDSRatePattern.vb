' Business object for a TDS rate pattern record: it keeps one row's columns in properties and
' moves them to and from a DataTable that CBSData.dTDSRatePattern loads and saves. GetRecord and
' GetRecordForRateChange load rsMain and copy its first row into the properties through
' FillProperties. InsertUpdateRecord copies the properties back with FillRs and hands the whole
' table to the data layer. UpdateRateChange closes a pattern's current period on the day before a
' new effective date and inserts an open-ended row, and PassReject marks a loaded record
' authorised.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Partial Public Class bTDSRatePattern
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError by every handler in the class, so wrapped errors carry
    ''' the class's full name alongside the method name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTDSRatePattern"

    ''' <summary>
    ''' Working table shared by the load and save methods; the properties mirror its first row, and
    ''' the insert branch of InsertUpdateRecord replaces it through GetRecord.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Sub New()
        MyBase.New()

    End Sub

#Region "Properties"
    ''' <summary>
    ''' Open-ended ending date given to each row inserted by InsertUpdateRecord, so the row stays
    ''' current until a later rate change closes it.
    ''' </summary>
    Private Const CSTTDSENDDATE As String = "31-Dec-9999"
    Private mvarTDSNo As Short
    Public Property TDSRate() As Decimal
        Get
            TDSRate = mvarTDSRate
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSRate = Value
        End Set
    End Property
    ''' <summary>
    ''' The date properties are Object-typed so they can hold a Date or DBNull.Value, and EndingDate
    ''' can also hold the CSTTDSENDDATE string.
    ''' </summary>
    Public Property StartingDate() As Object
        Get
            StartingDate = mvarStartingDate
        End Get
        Set(ByVal Value As Object)
            mvarStartingDate = Value
        End Set
    End Property
    Public Property EndingDate() As Object
        Get
            EndingDate = mvarEndingDate
        End Get
        Set(ByVal Value As Object)
            mvarEndingDate = Value
        End Set
    End Property
    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property
    Public Property ClearDate() As Object
        Get
            ClearDate = mvarClearDate
        End Get
        Set(ByVal Value As Object)
            mvarClearDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Operator id; 0 stands for none and FillRs saves it as DBNull, while FillProperties reads a
    ''' null column back as 0.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Public Property CorrectionOperator() As Integer
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOperator = Value
        End Set
    End Property
    Public Property CorrectionSupervisor() As Integer
        Get
            CorrectionSupervisor = mvarCorrectionSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSupervisor = Value
        End Set
    End Property
    Public Property CorrectionDate() As Object
        Get
            CorrectionDate = mvarCorrectionDate
        End Get
        Set(ByVal Value As Object)
            mvarCorrectionDate = Value
        End Set
    End Property
    Public Property CorrectionRemark() As String
        Get
            CorrectionRemark = mvarCorrectionRemark
        End Get
        Set(ByVal Value As String)
            mvarCorrectionRemark = Value
        End Set
    End Property
    ''' <summary>
    ''' PassReject sets this to 1; FillProperties reads a null column as 0, and FillRs writes it
    ''' unchanged.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Private mvarTDSRate As Decimal
    Private mvarStartingDate As Object
    Private mvarEndingDate As Object
    Private mvarEffectiveDate As Object
    Private mvarClearDate As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarRemarks As String
    Public Property TDSNo() As Short
        Get
            TDSNo = mvarTDSNo
        End Get
        Set(ByVal Value As Short)
            mvarTDSNo = Value
        End Set
    End Property
    Private mvarMinTDSRate As Decimal
    Public Property MinTDSRate() As Decimal
        Get
            MinTDSRate = mvarMinTDSRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMinTDSRate = Value
        End Set
    End Property
    Private mvarMaxTDSRate As Decimal
    Public Property MaxTDSRate() As Decimal
        Get
            MaxTDSRate = mvarMaxTDSRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxTDSRate = Value
        End Set
    End Property
    Private mvarCreateDate As Object
    Private mvarCorrectionOperator As Integer
    Private mvarCorrectionSupervisor As Integer
    Private mvarCorrectionDate As Object
    Private mvarCorrectionRemark As String
    Private mvarAuthorised As Short
    Public Property CreateDate() As Object
        Get
            CreateDate = mvarCreateDate
        End Get
        Set(ByVal Value As Object)
            mvarCreateDate = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Set by UpdateRateChange once the old period is closed; while True, the insert branch of
    ''' InsertUpdateRecord keeps the StartingDate the caller set instead of the head-office working
    ''' date. Nothing in the class clears it, so it stays set for later inserts through the same
    ''' instance.
    ''' </summary>
    Dim blnRateUpdate As Boolean
    Dim blnPass As Boolean
    Dim blnReject As Boolean

#Region "Methods"
    ''' <summary>
    ''' Copies rsMain.Rows(0) into the properties, turning DBNull into 0 for numbers, an empty
    ''' string for text and DBNull.Value for dates. Callers must first check that rsMain has a row,
    ''' since Rows(0) on an empty table throws. IIf evaluates both arms, so each column is read even
    ''' when it is null.
    ''' </summary>
    Private Sub FillProperties()
        Try
            TDSNo = IIf(IsDBNull(rsMain.Rows(0)("TDSNo")), 0, rsMain.Rows(0)("TDSNo"))
            TDSRate = IIf(IsDBNull(rsMain.Rows(0)("TDSRate")), 0, rsMain.Rows(0)("TDSRate"))
            StartingDate = IIf(IsDBNull(rsMain.Rows(0)("StartingDate")), DBNull.Value, rsMain.Rows(0)("StartingDate"))
            EndingDate = IIf(IsDBNull(rsMain.Rows(0)("EndingDate")), DBNull.Value, rsMain.Rows(0)("EndingDate"))
            MinTDSRate = IIf(IsDBNull(rsMain.Rows(0)("MinRate")), 0, rsMain.Rows(0)("MinRate"))
            MaxTDSRate = IIf(IsDBNull(rsMain.Rows(0)("MaxRate")), 0, rsMain.Rows(0)("MaxRate"))
            EffectiveDate = IIf(IsDBNull(rsMain.Rows(0)("EffectiveDate")), DBNull.Value, rsMain.Rows(0)("EffectiveDate"))
            ClearDate = IIf(IsDBNull(rsMain.Rows(0)("ClearDate")), DBNull.Value, rsMain.Rows(0)("ClearDate"))
            CreateDate = IIf(IsDBNull(rsMain.Rows(0)("CreateDate")), DBNull.Value, rsMain.Rows(0)("CreateDate"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
            Remarks = IIf(IsDBNull(rsMain.Rows(0)("Remarks")), "", rsMain.Rows(0)("Remarks"))
            CorrectionOperator = IIf(IsDBNull(rsMain.Rows(0)("CorrectionOperator")), 0, rsMain.Rows(0)("CorrectionOperator"))
            CorrectionSupervisor = IIf(IsDBNull(rsMain.Rows(0)("CorrectionSupervisor")), 0, rsMain.Rows(0)("CorrectionSupervisor"))
            CorrectionDate = IIf(IsDBNull(rsMain.Rows(0)("CorrectionDate")), DBNull.Value, rsMain.Rows(0)("CorrectionDate"))
            CorrectionRemark = IIf(IsDBNull(rsMain.Rows(0)("CorrectionRemark")), "", rsMain.Rows(0)("CorrectionRemark"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
        Catch exc As Exception
            ' Error Routine
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties into rsMain.Rows(0): ids of 0 and empty remark strings are written
    ''' as DBNull, and dates left as Nothing become DBNull, so a value loaded as null goes back as
    ''' null. TDSNo, StartingDate, EndingDate, the rates and Authorised are written as they stand.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("TDSNo") = TDSNo
            dr("TDSRate") = TDSRate
            dr("StartingDate") = StartingDate
            dr("EndingDate") = EndingDate
            dr("EffectiveDate") = IIf(IsNothing(EffectiveDate), DBNull.Value, EffectiveDate)
            dr("MinRate") = MinTDSRate
            dr("MaxRate") = MaxTDSRate
            dr("ClearDate") = IIf(IsNothing(ClearDate), DBNull.Value, ClearDate)
            dr("CreateDate") = IIf(IsNothing(CreateDate), DBNull.Value, CreateDate)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            dr("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
            dr("CorrectionSupervisor") = IIf(CorrectionSupervisor = 0, DBNull.Value, CorrectionSupervisor)
            dr("CorrectionDate") = IIf(IsNothing(CorrectionDate), DBNull.Value, CorrectionDate)
            dr("CorrectionRemark") = IIf(CorrectionRemark = "", DBNull.Value, CorrectionRemark)
            dr("Authorised") = Authorised

        Catch exc As Exception
            ' Error Routine
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a pattern through the data layer by number and date and fills the properties from its
    ''' first row. Returns True only when a row came back; otherwise the function ends without a
    ''' Return and yields False, with the properties unchanged but rsMain holding the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal intTDSNo As Short, ByVal sDate As Object) As Boolean
        Dim vvDate As Object
        Dim objData As CBSData.dTDSRatePattern
        Try
            objData = New CBSData.dTDSRatePattern
            rsMain = objData.GetRecord(intTDSNo, sDate, vvDate)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties: when rsMain was never loaded, or UpdateMode is 1, a new row is
    ''' prepared first; then FillRs copies the properties into row 0 and the whole table goes to the
    ''' data layer, whose result is returned. In other modes the row already in rsMain is updated,
    ''' so a Get call must have loaded it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dtRes As Object
        Dim objData As CBSData.dTDSRatePattern

        Try
            objData = New CBSData.dTDSRatePattern
            ' Head-office working date, used as the create date and, outside a rate change, as the
            ' starting date of an inserted row.
            dtRes = gWorkingDateOfHO()

            If rsMain Is Nothing Or UpdateMode = 1 Then
                ' Reloads rsMain through GetRecord with number 0 and no date so the table carries
                ' the columns FillRs writes, then appends a new row. When that load returns no
                ' rows, the appended row is Rows(0), the one FillRs fills.
                Call GetRecord(0, DBNull.Value)
                Me.CreateDate = dtRes
                If Not blnRateUpdate Then
                    Me.StartingDate = dtRes
                End If
                ' Stores the string constant rather than a Date; the data row receives it as it
                ' stands.
                Me.EndingDate = CSTTDSENDDATE
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            Call FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
            End If
            Return InsertUpdateRecord

        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Moves a pattern to a new rate from vEffectiveFrom: it fetches the row
    ''' GetRecordByDateCondition finds, ends it the day before, saves it, and only if that save
    ''' succeeds inserts an open-ended row from the current properties, using the StartingDate the
    ''' caller set beforehand. Returns True whether or not a row was found or saved; failures
    ''' surface only as exceptions.
    ''' </summary>
    Public Function UpdateRateChange(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As CBSData.dTDSRatePattern
        Dim rsInstance As DataTable
        Try
            objData = New CBSData.dTDSRatePattern

            rsInstance = objData.GetRecordByDateCondition(intPatternCd, vEffectiveFrom)
            If rsInstance.Rows.Count > 0 Then
                ' Subtracting one day means an effective date on the 10th closes the old row on
                ' the 9th, leaving no gap or overlap when the new row starts on vEffectiveFrom.
                rsInstance.Rows(0)("EndingDate") = DateAdd(DateInterval.Day, -1, CDate(vEffectiveFrom))
                If objData.InsertUpdateRecord(rsInstance) Then
                    blnRateUpdate = True
                    Me.EndingDate = CSTTDSENDDATE
                    ' Mode 1 takes the insert branch of InsertUpdateRecord, which reloads rsMain
                    ' and appends the new row.
                    If InsertUpdateRecord(1) Then
                    End If
                End If
            End If

            Return True
        Catch exc As Exception
            Throw LANVOVEXError(exc, "UpdateRateChange", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as UpdateRateChange, but the result becomes rsMain and fills the properties;
    ''' returns True only when a row matches, and False otherwise.
    ''' </summary>
    Public Function GetRecordForRateChange(ByVal intPatternCode As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As CBSData.dTDSRatePattern
        Try
            objData = New CBSData.dTDSRatePattern

            rsMain = objData.GetRecordByDateCondition(intPatternCode, vEffectiveFrom)
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                Return True
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecordForRateChange", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's list, or Nothing when it has no rows, so callers test for Nothing
    ''' rather than an empty table. Clearing rsDetail in Finally leaves the table already returned
    ''' untouched.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objData As CBSData.dTDSRatePattern
        Dim rsDetail As DataTable
        Try
            objData = New CBSData.dTDSRatePattern
            rsDetail = objData.GetList()
            If rsDetail.Rows.Count > 0 Then
                Return rsDetail
            Else
                Return Nothing
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", g_modName)
        Finally
            objData = Nothing
            rsDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same contract as GetList for the rows the data layer returns for authorisation, with Nothing
    ''' when there are none.
    ''' </summary>
    Public Function GetListForAuthorisation() As DataTable
        Dim objData As CBSData.dTDSRatePattern
        Dim rsDetail As DataTable
        Try
            objData = New CBSData.dTDSRatePattern
            rsDetail = objData.GetListForAuthorisation()
            If rsDetail.Rows.Count > 0 Then
                Return rsDetail
            Else
                Return Nothing
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListForAuthorisation", g_modName)
        Finally
            objData = Nothing
            rsDetail = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the record by number and start date, stamps iSpr as Supervisor and sets Authorised to
    ''' 1, then saves the loaded rsMain through InsertUpdateRecord with DataUpdateEnum.Update. The
    ''' result is set True before the load, so the function returns True even when no record matches
    ''' or the save returns False.
    ''' </summary>
    Public Function PassReject(ByVal iSpr As Integer, ByVal intTDSNo As Short, ByVal vStartDate As Object, ByVal intPassReject As TransactionPassRejectEnum) As Boolean
        Try
            PassReject = True
            If GetRecord(intTDSNo, vStartDate) Then
                Me.Supervisor = iSpr
                Me.Authorised = 1

                If InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                    PassReject = True
                End If
            End If
        Catch exc As Exception
            ' Error Routine
            Throw LANVOVEXError(exc, "PassReject", g_modName)
        Finally

        End Try
    End Function
#End Region

End Class
