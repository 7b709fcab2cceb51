' Keeps one customer operative-marking request in memory and moves it between property fields and
' a one-row DataTable held in rsMain, which the dCustOperativeMarking data class reads and saves.
' GetRecord loads a row and copies it into the properties through FillProperties, and
' InsertUpdateRecord copies the properties back through FillRs and hands the table to the data
' class. IsValid checks a customer before a request is raised. PassReject loads a pending request,
' stamps the authorisation fields and either rejects it, or first marks the customer operative and
' then saves it. Every caught exception is rethrown wrapped by LANVOVEXError with the method name
' and gModuleName.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCustOperativeMarking
    Inherits BusinessCommon
    Private mvarAuto As Long
    Private mvarCustNo As Integer
    Private mvarOperativeDate As Date
    Private mvarOperator As Integer
    Private mvarEntryTime As Date
    Private mvarEntryNode As Integer
    Private mvarAuthorised As Short
    Private mvarSupervisor As Integer
    Private mvarAuthorisedTime As Date
    Private mvarAuthoNode As Integer
    Private mvarStatus As Short
    Private mvarRemarks As String
    ''' <summary>
    ''' Holds the message from the last failed IsValid or PassReject check. It is not cleared on
    ''' success, so read it only after a False result.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Shared by GetRecord, InsertUpdateRecord and PassReject: an Update save writes into whatever
    ''' row GetRecord last loaded here.
    ''' </summary>
    Private rsMain As DataTable
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustOperativeMarking"

    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property
    Public Property OperativeDate() As Date
        Get
            OperativeDate = mvarOperativeDate
        End Get
        Set(ByVal Value As Date)
            mvarOperativeDate = Value
        End Set
    End Property
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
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
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property AuthorisedTime() As Date
        Get
            AuthorisedTime = mvarAuthorisedTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthorisedTime = Value
        End Set
    End Property
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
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
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the first row of rsMain into the properties, turning DBNull into 0, an empty string,
    ''' or whatever GetDateFromDB returns. Callers must make sure the table has at least one row.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
            OperativeDate = GetDateFromDB(.Rows(0).Item("OperativeDate"))
            OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
            EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            AuthorisedTime = GetDateFromDB(.Rows(0).Item("AuthorisedTime"))
            AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
        End With
    End Sub
    ''' <summary>
    ''' Mirror of FillProperties in the other direction: a zero number or an empty Remarks is stored
    ''' as DBNull, so 0 and NULL are one value here. For example, Status 0 is written as NULL and
    ''' read back as 0, while Status 9 survives as 9. Dates go through GetDateForDB.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
            .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            .Rows(0).Item("OperativeDate") = GetDateForDB(OperativeDate)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            .Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)
            .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("AuthorisedTime") = GetDateForDB(AuthorisedTime)
            .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
        End With
    End Sub
    ''' <summary>
    ''' Returns False without touching the properties when no row matches, so values from an earlier
    ''' load remain, although rsMain still takes the new empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean
        Dim objData As dCustOperativeMarking
        Try
            objData = New dCustOperativeMarking
            rsMain = objData.GetRecord(pAutoNo)
            objData = Nothing
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For Insert, the table is reloaded with GetRecord(0) to get its columns. Because
    ''' FillProperties runs only on a non-empty result, the caller's property values stay in place
    ''' before a new row is added. For Update, the row loaded by an earlier GetRecord is
    ''' overwritten.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dCustOperativeMarking, lNewRow As DataRow
        Dim lOK As Boolean
        Try
            objData = New dCustOperativeMarking
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then GetRecord(0)
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                lNewRow = rsMain.NewRow
                rsMain.Rows.Add(lNewRow)
            Else
                lNewRow = rsMain.Rows(0)
            End If
            ' FillRs writes into Rows(0), which is the added row only when the reloaded table held
            ' no rows.
            FillRs()
            lOK = objData.InsertUpdateRecord(rsMain)
            ' Read back from the row after the data layer saves it, so a value written into the
            ' row during the save reaches Auto.
            Auto = rsMain.Rows(0).Item("Auto")
            objData = Nothing
            InsertUpdateRecord = lOK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The checks run in order and stop at the first failure: the customer number is set, the
    ''' customer exists, the customer is currently marked inoperative, and no marking request for it
    ''' is already pending. Only the last check reaches dCustOperativeMarking.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim lCustData As dCustomer, objData As dCustOperativeMarking
        Dim lCustRs As DataTable
        Try
            lCustRs = Nothing
            If CustNo = 0 Then
                ErrorStr = "Customer Number can not be blank"
                IsValid = False
                Exit Function
            End If
            lCustData = New dCustomer
            lCustRs = lCustData.GetRecord(CustNo, "")
            If lCustRs.Rows.Count = 0 Then
                ErrorStr = "Customer Not Found"
                IsValid = False
                Exit Function
            End If
            ' A NULL IsInoperative counts the same as 0, so such a customer is rejected as already
            ' operative.
            If IsDBNull(lCustRs.Rows(0).Item("IsInoperative")) OrElse lCustRs.Rows(0).Item("IsInoperative") = 0 Then
                ErrorStr = "Customer Is Operative"
                IsValid = False
                Exit Function
            End If
            objData = New dCustOperativeMarking
            If objData.IsMarkingReqeustExist(CustNo) Then
                ErrorStr = "Operative Marking Request Already Pending for Authorisation"
                IsValid = False
                Exit Function
            End If
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            ' Runs on every exit, including the early returns, so the customer table is cleared
            ' and disposed whatever the outcome.
            If Not lCustRs Is Nothing Then
                lCustRs.Rows.Clear()
                lCustRs.Dispose()
            End If
            lCustRs = Nothing
            lCustData = Nothing
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the request by pAutoNo first, so rsMain holds its row for the Update save at the end.
    ''' A request that is already authorised cannot be passed or rejected again.
    ''' </summary>
    Public Function PassReject(ByVal pOption As EnumClass.TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim lCustData As dCustomer
        Dim lOK As Boolean
        Try
            If GetRecord(pAutoNo) = False Then
                ErrorStr = "Record Not Found for Authorisation"
                PassReject = False
                Exit Function
            End If
            If CustNo = 0 Then
                ErrorStr = "Customer Number can not be blank"
                PassReject = False
                Exit Function
            End If
            If Authorised = 1 Then
                ErrorStr = "Record is Already Authorised"
                PassReject = False
                Exit Function
            End If
            ' The same-operator rule applies only to Pass, so an entry operator may reject their
            ' own request.
            If pOption = EnumClass.TransactionPassRejectEnum.Pass And OperatorID = pSpr Then
                ErrorStr = "Authorisation Operator and Entry Operator can not be Same"
                PassReject = False
                Exit Function
            End If
            ' Authorised becomes 1 for both outcomes. Status 9 then marks a reject, while a pass
            ' keeps the loaded Status.
            Authorised = 1
            Supervisor = pSpr
            AuthorisedTime = Now
            AuthoNode = pAuthoNode
            If pOption = EnumClass.TransactionPassRejectEnum.Reject Then
                Status = 9
                lOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                lCustData = New dCustomer
                ' The customer is marked operative before the request is saved, and the request is
                ' saved only when that call returns True. On False, the stored request is not
                ' updated, although the properties already hold the new authorisation values.
                lOK = lCustData.MarkCustomerOperative(CustNo)
                If lOK Then lOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
            PassReject = lOK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        Finally
            lCustData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the three filters straight to dCustOperativeMarking and returns its table unchanged.
    ''' </summary>
    Public Function GetListForAutho(ByVal pBranchID As Integer, ByVal pNodeId As Integer, ByVal pSpr As Integer) As DataTable
        Dim objData As dCustOperativeMarking
        Try
            objData = New dCustOperativeMarking
            GetListForAutho = objData.GetListForAutho(pBranchID, pNodeId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAutho", gModuleName)
        End Try
    End Function
End Class
