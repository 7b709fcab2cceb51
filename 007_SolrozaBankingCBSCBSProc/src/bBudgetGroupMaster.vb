' Holds one budget group record as properties and moves it between those properties and a
' DataTable from dBudgetGroupMaster. GetRecord loads the table into rsMain and copies row 0 into
' the properties through FillProperties. InsertUpdateRecord writes the properties back into row 0
' through FillRs and hands the whole table to the data layer. rsMain is the state these calls
' share, so a load before a save makes the save target the loaded row. The list, delete and
' next-number methods pass straight through to a new dBudgetGroupMaster and keep no state.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bBudgetGroupMaster
    Inherits BusinessCommon
    '------------------------------------------------------------------------------------------
    '   Methods & Properties for Class Module "BudgetGroup"
    '------------------------------------------------------------------------------------------
    '   GLOBAL DECLARATION AREA - START
    '------------------------------------------------------------------------------------------
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudgetGroupMaster"

    ''' <summary>
    ''' Backing fields, one per column of the budget group table; each public property below reads
    ''' and writes one of them with no checks.
    ''' </summary>
    Private mvarBudgetGroupId As Integer
    Private mvarBudgetGroupName As String
    Private mvarBalancesheetType As Short
    Private mvarOpr As Short
    Private mvarSpr As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the column is empty, which FillProperties
    ''' stores in place of a date.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarBudgetMainGrpcode As Integer
    '------------------------------------------------------------------------------------------
    '   CLASS LEVEL CONTROL AREA - START
    '------------------------------------------------------------------------------------------
    Private rsMain As DataTable

    Public Property BudgetGroupId() As Integer
        Get
            BudgetGroupId = mvarBudgetGroupId
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetGroupId = Value
        End Set
    End Property

    Public Property BudgetGroupName() As String
        Get
            BudgetGroupName = mvarBudgetGroupName
        End Get
        Set(ByVal Value As String)
            mvarBudgetGroupName = Value
        End Set
    End Property

    Public Property BudgetMainGrpcode() As Integer
        Get
            BudgetMainGrpcode = mvarBudgetMainGrpcode
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetMainGrpcode = Value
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

    Public Property BalanceSheetType() As Short
        Get
            BalanceSheetType = mvarBalancesheetType
        End Get
        Set(ByVal Value As Short)
            mvarBalancesheetType = Value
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

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 only, so rsMain must already hold a row; GetRecord calls it only after checking
    ''' the row count.
    ''' </summary>
    Private Sub FillProperties()
        '------------------------------------------------------------------------------------------
        '   Purpose: To fill the class property from the values stored in an internal recordset
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain

            ' Each IIf turns a database NULL into 0, "" or DBNull. IIf evaluates both
            ' branches, so every column is read either way, and a missing column throws and is
            ' rethrown through LANVOVEXError.
            BudgetGroupId = IIf(IsDBNull(rsTemp.Rows(0).Item("BudgetGroupId")), 0, rsTemp.Rows(0).Item("BudgetGroupId"))
            BudgetGroupName = IIf(IsDBNull(rsTemp.Rows(0).Item("BudgetGroupName")), "", rsTemp.Rows(0).Item("BudgetGroupName"))
            BalanceSheetType = IIf(IsDBNull(rsTemp.Rows(0).Item("BalanceSheetType")), 0, rsTemp.Rows(0).Item("BalanceSheetType"))
            Opr = IIf(IsDBNull(rsTemp.Rows(0).Item("Opr")), 0, rsTemp.Rows(0).Item("Opr"))
            Spr = IIf(IsDBNull(rsTemp.Rows(0).Item("Spr")), 0, rsTemp.Rows(0).Item("Spr"))
            Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")), 0, rsTemp.Rows(0).Item("Authorised"))
            EntryDate = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryDate")), System.DBNull.Value, rsTemp.Rows(0).Item("EntryDate"))
            BudgetMainGrpcode = IIf(IsDBNull(rsTemp.Rows(0).Item("BudgetMainGrpcode")), 0, rsTemp.Rows(0).Item("BudgetMainGrpcode"))

            rsTemp = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, which must exist. BudgetGroupId is not written,
    ''' so the key column keeps whatever that row already holds.
    ''' </summary>
    Private Sub FillRs()
        '------------------------------------------------------------------------------------------
        '   Purpose: To fill the internal recordset from the values stored in the class properties
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain

            ' Zero numbers and an empty name are stored as DBNull, the inverse of FillProperties:
            ' a Status read from NULL comes in as 0 and goes back out as NULL, so a real value of
            ' 0 cannot be stored this way.
            rsTemp.Rows(0).Item("BudgetGroupName") = IIf(BudgetGroupName = "", System.DBNull.Value, BudgetGroupName)
            rsTemp.Rows(0).Item("BalanceSheetType") = IIf(BalanceSheetType = 0, System.DBNull.Value, BalanceSheetType)
            rsTemp.Rows(0).Item("Opr") = IIf(Opr = 0, System.DBNull.Value, Opr)
            rsTemp.Rows(0).Item("Spr") = IIf(Spr = 0, System.DBNull.Value, Spr)
            rsTemp.Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            rsTemp.Rows(0).Item("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
            ' FillProperties puts DBNull.Value, not Nothing, into an empty EntryDate, and
            ' DBNull.Value is not Nothing, so it passes through unchanged; only an EntryDate never
            ' set is converted here.
            rsTemp.Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), System.DBNull.Value, EntryDate)
            rsTemp.Rows(0).Item("BudgetMainGrpcode") = IIf(BudgetMainGrpcode = 0, System.DBNull.Value, BudgetMainGrpcode)

            rsTemp = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after loading row 0 into the properties. When the data layer gives no rows,
    ''' rsMain is still replaced by the empty table, the properties keep their old values, and the
    ''' function ends without a Return, so it yields False.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        '------------------------------------------------------------------------------------------
        '   Purpose: To read a properties from the DB and fill the class properties with the same
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim objData As dBudgetGroupMaster

        Try
            objData = New dBudgetGroupMaster

            rsMain = objData.GetRecord(pAuto, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True

            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through FillRs and the data layer and returns the layer's result. Any
    ''' mode other than Insert fills row 0 of the table already held, so that table must have a row;
    ''' with none, FillRs throws and the error is rethrown through LANVOVEXError. UpdateMode is only
    ''' read, though passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        '------------------------------------------------------------------------------------------
        '   Purpose: To call a DB procedure to insert a record in DB or to update an existing record
        '            in the DB
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim objData As dBudgetGroupMaster
        Dim blnResult As Boolean
        Dim rsTemp As DataRow
        Try
            objData = New dBudgetGroupMaster
            ' When no table is loaded yet, the record for the current BudgetGroupId is read
            ' first into rsMain. The properties keep the values the caller set.
            If rsMain Is Nothing Then
                rsMain = objData.GetRecord(BudgetGroupId, "")
            End If
            ' Add mode clears the rows held and appends a blank row before FillRs, so the row 0
            ' it fills is the new one.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            End If

            FillRs()

            ' The whole table goes to the data layer, so in update mode every column of the loaded
            ' row, including ones FillRs leaves alone, is sent back as it was read.
            blnResult = objData.InsertUpdateRecord(rsMain)

            If blnResult = True Then
            End If

            InsertUpdateRecord = blnResult

        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data layer with pAuto; the returned table is not kept in rsMain, so it
    ''' has no effect on a later InsertUpdateRecord.
    ''' </summary>
    Public Function GetList(ByVal pAuto As Integer) As DataTable
        Dim objData As dBudgetGroupMaster

        Try
            objData = New dBudgetGroupMaster

            GetList = objData.GetList(pAuto)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Passes the main group code to the data layer and returns its table unchanged, without
    ''' touching rsMain.
    ''' </summary>
    Public Function GetListByMainGroupcode(ByVal bytMainGrpCode As Integer) As DataTable
        Dim objData As dBudgetGroupMaster

        Try
            objData = New dBudgetGroupMaster

            GetListByMainGroupcode = objData.GetListByMainGroupcode(bytMainGrpCode)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListByMainGroupcode", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Declared without a return type, so it returns Object holding whatever the data layer's
    ''' DeleteBudgetGroup gives back.
    ''' </summary>
    Public Function DeleteBudgetGroup(ByVal iAuto As Integer)

        Try
            Dim objData As New dBudgetGroupMaster
            DeleteBudgetGroup = objData.DeleteBudgetGroup(iAuto)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "DeleteBudgetGroup", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's next number without storing it; this class never assigns it to
    ''' BudgetGroupId itself.
    ''' </summary>
    Public Function GetNextAutoNo() As Integer
        Dim objData As dBudgetGroupMaster

        Try
            objData = New dBudgetGroupMaster

            GetNextAutoNo = objData.GetNextAutoNo

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
