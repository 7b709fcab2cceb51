' Holds one budget main group record as properties and saves it through dBUDGETMAINGROUPMASTER,
' logging change history along the way. GetRecord fills rsMain and copies row 0 into the
' properties. InsertUpdateRecord loads a missing table, compares old and new values through
' RecordChanges on update, writes the properties back with FillRs, assigns a code when the row has
' none, and sends the table to the data layer. An insert adds one history entry for the new code,
' while an update adds one entry per changed name or status under a shared batch number.
' CorrectedNode is set by the caller and passed into every history call.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bBUDGETMAINGROUPMASTER
    Inherits BusinessCommon
    '------------------------------------------------------------------------------------------
    '   Methods & Properties for Class Module "BUDGETMAINGROUPMASTER"
    '------------------------------------------------------------------------------------------
    '   GLOBAL DECLARATION AREA - START
    '------------------------------------------------------------------------------------------
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBUDGETMAINGROUPMASTER"

    ''' <summary>
    ''' Backing fields for the record's columns; code is the key, read by FillProperties but never
    ''' written by FillRs.
    ''' </summary>
    Private mvarcode As Integer
    Private mvarMainGroupNAME As String
    Private mvarOpr As Short
    Private mvarStatus As Short
    Private mvarEntryDate As Object

    ''' <summary>
    ''' Batch number drawn in RecordChanges and shared by every history entry of one update.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set True by RecordChanges when a difference is found; nothing in this class clears it, so it
    ''' stays True for later saves on the same instance.
    ''' </summary>
    Private bDataChanged As Boolean
    ' Parameter for storing details related to event
    Public CorrectedNode As Integer
    '------------------------------------------------------------------------------------------
    '   CLASS LEVEL CONTROL AREA - START
    '------------------------------------------------------------------------------------------
    Private rsMain As DataTable


    '------------------------------------------------------------------------------------------
    '   CLASS LEVEL CONTROL AREA - END
    '------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------
    '   Properties Area of The Class - START
    '------------------------------------------------------------------------------------------

    Public Property code() As Integer
        Get
            code = mvarcode
        End Get
        Set(ByVal Value As Integer)
            mvarcode = Value
        End Set
    End Property

    Public Property MainGroupNAME() As String
        Get
            MainGroupNAME = mvarMainGroupNAME
        End Get
        Set(ByVal Value As String)
            mvarMainGroupNAME = Value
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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

    '------------------------------------------------------------------------------------------
    '   Properties Area of The Class - END
    '------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------
    '   Methods Area of The Class - START
    '------------------------------------------------------------------------------------------
    Private Sub FillProperties()
        '------------------------------------------------------------------------------------------
        '   Purpose: To fill the class property from the values stored in an internal recordset
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain

            ' Reads only row 0, which GetRecord checks exists before calling; NULL columns become
            ' 0, an empty string or DBNull.
            code = IIf(IsDBNull(rsTemp.Rows(0).Item("code")), 0, rsTemp.Rows(0).Item("code"))
            MainGroupNAME = IIf(IsDBNull(rsTemp.Rows(0).Item("MainGroupNAME")), "", rsTemp.Rows(0).Item("MainGroupNAME"))
            Opr = IIf(IsDBNull(rsTemp.Rows(0).Item("Opr")), 0, rsTemp.Rows(0).Item("Opr"))
            Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
            EntryDate = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryDate")), System.DBNull.Value, rsTemp.Rows(0).Item("EntryDate"))

            rsTemp = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes row 0 of rsMain and leaves the Code column alone, so InsertUpdateRecord sets it
    ''' afterwards when it is still empty; 0 or an empty name is stored as DBNull.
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

            rsTemp.Rows(0).Item("MainGroupNAME") = IIf(MainGroupNAME = "", System.DBNull.Value, MainGroupNAME)
            rsTemp.Rows(0).Item("Opr") = IIf(Opr = 0, System.DBNull.Value, Opr)
            rsTemp.Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            ' An EntryDate read from a NULL column is DBNull.Value, not Nothing, so it is written
            ' back unchanged.
            rsTemp.Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate), System.DBNull.Value, EntryDate)

            rsTemp = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when a row was found and copied into the properties; with no rows, rsMain
    ''' becomes the empty table and the function returns False with the properties untouched.
    ''' </summary>
    Public Function GetRecord(ByVal pcode As Integer) As Boolean
        '------------------------------------------------------------------------------------------
        '   Purpose: To read a properties from the DB and fill the class properties with the same
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim objData As dBUDGETMAINGROUPMASTER

        Try
            objData = New dBUDGETMAINGROUPMASTER

            rsMain = objData.GetRecord(pcode, "")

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
    ''' Order matters: the table is loaded, RecordChanges compares stored values against the
    ''' properties, and only then does FillRs overwrite the row. Run after FillRs, every comparison
    ''' would see equal values and log nothing.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        '------------------------------------------------------------------------------------------
        '   Purpose: To call a DB procedure to insert a record in DB or to update an existing record
        '            in the DB
        '   Input  : None
        '   Output : None
        '------------------------------------------------------------------------------------------
        Dim objData As dBUDGETMAINGROUPMASTER
        Dim blnResult As Boolean
        Dim rsTemp As DataRow
        Try
            objData = New dBUDGETMAINGROUPMASTER
            If rsMain Is Nothing Then
                ' The blank table is replaced at once, since GetRecord stores the data layer's
                ' table in rsMain; when a row is found, FillProperties then replaces the
                ' properties with the stored values before FillRs writes them back.
                rsMain = New DataTable
                GetRecord(code)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Insert appends a blank row without clearing the table; FillRs and the Code check
                ' below work on row 0, which is this new row only when the table held no rows.
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                Call RecordChanges()
            End If

            FillRs()
            ' A missing code becomes the next auto number: a new row's DBNull Code joined with an
            ' empty string gives an empty string, Val of that is 0, so GetNextAutoNo is used; a
            ' loaded row with Code 12 gives 12 and is kept.
            If Val(rsMain.Rows(0).Item("Code") & "") = 0 Then rsMain.Rows(0).Item("Code") = GetNextAutoNo()

            blnResult = objData.InsertUpdateRecord(rsMain)
            ' Copies the key from row 0 after the save, so after an insert code holds the number
            ' assigned above and the history entry below uses it.
            code = rsMain.Rows(0).Item("Code")
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then

                ' This history entry is written whatever blnResult is, and it records the new code
                ' and the caller's CorrectedNode.
                Call ADDChangeHistory(9999, "BudgetMainGroupMaster", "Code", code, _
                                      "New Code " & code, code, 0, _
                                      Opr, Opr, _
                                      1, CorrectedNode, code, 0#, Nothing, Nothing, 0)

            End If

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
    ''' Pass-through to the data layer; the result is returned and not kept in rsMain.
    ''' </summary>
    Public Function GetList(ByVal pcode As Integer) As DataTable
        Dim objData As dBUDGETMAINGROUPMASTER

        Try
            objData = New dBUDGETMAINGROUPMASTER

            GetList = objData.GetList(pcode)

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns the data layer's result as Object.
    ''' </summary>
    Public Function DeleteBudgetGroup(ByVal icode As Integer)

        Try
            Dim objData As New dBUDGETMAINGROUPMASTER
            DeleteBudgetGroup = objData.DeleteBudgetGroup(icode)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "DeleteBudgetGroup", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Gets the next number from the data layer; InsertUpdateRecord uses it for rows whose Code is
    ''' still empty or zero.
    ''' </summary>
    Public Function GetNextAutoNo() As Integer
        Dim objData As dBUDGETMAINGROUPMASTER

        Try
            objData = New dBUDGETMAINGROUPMASTER

            GetNextAutoNo = objData.GetNextAutoNo

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Must run before FillRs, while row 0 still holds the stored values. Each call draws a new
    ''' batch number even when nothing differs, and only the name and status are compared, so
    ''' EntryDate and Opr changes are not logged.
    ''' </summary>
    Private Sub RecordChanges()
        Dim iWorkingDate As Object
        Dim obj As bChangeHistory
        Try
            ' Finding out Working Date 
            iWorkingDate = FetchWorkingDate(9999)
            iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                obj = New bChangeHistory

                ' Both sides are trimmed and a NULL name reads as an empty string, so a stored "
                ' Capital " against a property of "Capital" counts as no change.
                If Not rsMain.Rows(0).Item("MainGroupNAME").ToString.Trim = (MainGroupNAME & "").Trim Then
                    bDataChanged = True
                    Call obj.AddChanges(9999, iBatchID, "BudgetMainGroupMaster", "MainGroupNAME", rsMain.Rows(0).Item("MainGroupNAME").ToString.Trim, _
                                        "Old MainGroupNAME : " & rsMain.Rows(0).Item("MainGroupNAME").ToString.Trim, _
                                        CType(MainGroupNAME & "", String).Trim, _
                                        "New MainGroupNAME: " & CType(MainGroupNAME & "", String).Trim, _
                                        code, 0, iWorkingDate, Opr,
                                        Opr, _
                                        1, CorrectedNode, System.DBNull.Value, code, 0#, Nothing, Nothing)
                End If

                ' The stored status passes through GetShortValue before comparing; a stored 1
                ' against a property of 2 logs one entry with old 1 and new 2, under the same
                ' batch number as a name change.
                If GetShortValue(.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    Call obj.AddChanges(9999, iBatchID, "BudgetMainGroupMaster", "Status", CType(GetShortValue(.Rows(0).Item("Status")), String), _
                                        "Old Status : " & GetShortValue(.Rows(0).Item("Status")), _
                                        Status, _
                                        "New Status: " & Status, _
                                        code, 0, iWorkingDate, Opr,
                                         Opr, _
                                        1, CorrectedNode, System.DBNull.Value, code, 0#, Nothing, Nothing)
                End If

            End With

        Catch exc As Exception
            Throw LANVOVEXError(exc, "RecordChanges", gModuleName)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    '   Methods Area of The Class - END
    '------------------------------------------------------------------------------------------
End Class
