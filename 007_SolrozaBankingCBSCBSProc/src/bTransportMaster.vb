' Keeps one transport record per branch and moves it between its private fields and the
' dTransportMaster data layer: it loads, validates, inserts, updates and approves or rejects
' records. GetRecord and InsertUpdateRecord both leave the fetched DataTable in rsMain.
' FillProperties copies that table's first row into the properties, turning DBNull into 0 or an
' empty string, and FillRs copies the properties back, turning 0 and empty strings into DBNull.
' PassReject reuses GetRecord followed by an update. Most methods rethrow failures wrapped by
' LANVOVEXError with their own name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTransportMaster
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTransportMaster"

    Private mvarCode As Integer
    Private mvartransportname As String
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarAddress3 As String
    Private mvarCity As String
    Private mvarBranchCode As Integer
    Private mvarStatus As Short
    Private mvarOperator As Short
    Private mvarSupervisor As Short
    ''' <summary>
    ''' Supplies the next Code when a record is inserted. It is created once per instance.
    ''' </summary>
    Private mRunningNum As New bRunningNumbers

    ''' <summary>
    ''' Collects validation messages, each ending in "|". IsValid only appends to it, so messages
    ''' from earlier calls stay until a caller clears it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Holds the table from the latest fetch. FillProperties and FillRs both work on its row 0, so
    ''' it must hold at least one row before either is called.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow
    ''' <summary>
    ''' With Option Strict Off, the Object returned by IIf converts implicitly to each property's
    ''' type. A null Status, for example, loads as 0.
    ''' </summary>
    Private Sub FillProperties()

        Try
            Code = IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code"))
            transportname = IIf(IsDBNull(rsMain.Rows(0)("TransportName")), "", rsMain.Rows(0)("TransportName"))
            Address1 = IIf(IsDBNull(rsMain.Rows(0)("Address1")), "", rsMain.Rows(0)("Address1"))
            Address2 = IIf(IsDBNull(rsMain.Rows(0)("Address2")), "", rsMain.Rows(0)("Address2"))
            Address3 = IIf(IsDBNull(rsMain.Rows(0)("Address3")), "", rsMain.Rows(0)("Address3"))
            City = IIf(IsDBNull(rsMain.Rows(0)("City")), "", rsMain.Rows(0)("City"))
            ' DataRow column lookup by name ignores case here, so "branchCode" and "BranchCode"
            ' reach the same column.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("branchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("supervisor")), 0, rsMain.Rows(0)("supervisor"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property



    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property transportname() As String
        Get
            transportname = mvartransportname
        End Get
        Set(ByVal Value As String)
            mvartransportname = Value
        End Set
    End Property


    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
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

    Public Property Operator_Renamed() As Short
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Short
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Reverses FillProperties. Because 0 and "" are stored as DBNull, a Status of 0 is saved as
    ''' null and reads back as 0.
    ''' </summary>
    Private Sub FillRs()

        Try

            ' On insert, this is the row InsertUpdateRecord just added only while the lookup with
            ' code 0 returned an empty table.
            dr = rsMain.Rows(0)
            dr("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr("TransportName") = IIf(transportname = "", DBNull.Value, transportname)
            dr("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
            dr("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
            dr("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
            dr("City") = IIf(City = "", DBNull.Value, City)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Returns True and fills the properties when a row matches. When nothing matches, it returns
    ''' the default False, leaves the properties as they were, and keeps the empty table in rsMain.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Short, ByVal BrCode As Integer) As Boolean

        Dim objMain As dTransportMaster

        Try

            objMain = New dTransportMaster

            rsMain = objMain.GetRecord(PrimKey, BrCode)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objMain = Nothing
        End Try

    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Dim objMain As dTransportMaster

        Try

            objMain = New dTransportMaster

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Code 0 is used only to get a table with the right columns that can take the new
                ' row.
                rsMain = objMain.GetRecord(0, BranchCode)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' Set before FillRs so the new row receives the generated number. Any Code the
                ' caller set is replaced.
                Code = mRunningNum.NextNumber(RunningNumbersEnum.TransportMaster)
            Else
                ' Code and BranchCode must already identify a stored record; Rows(0) throws when
                ' none matches, and the error is rethrown through LANVOVEXError.
                rsMain = objMain.GetRecord(Code, BranchCode)
                dr = rsMain.Rows(0)
            End If

            Call FillRs()

            ' The result comes entirely from the data layer saving rsMain with its added or
            ' changed row.
            InsertUpdateRecord = objMain.InsertUpdateRecord(rsMain)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objMain = Nothing
        End Try

    End Function


    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions) As DataTable

        Dim objMain As dTransportMaster

        Try

            objMain = New dTransportMaster

            GetList = objMain.GetList(intListOpt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objMain = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Starts as True. Each failed check appends its message and sets False, so every failure is
    ''' reported in one call rather than stopping at the first.
    ''' </summary>
    Public Function IsValid(Optional ByVal pCheckCodeForDup As Boolean = False) As Boolean

        Dim objMain As dTransportMaster
        Dim rs As DataTable

        Try

            objMain = New dTransportMaster

            IsValid = True

            ' IsDBNull on an Integer value is always False, so only the zero test can reject here.
            If IsDBNull(BranchCode) Or BranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0149") & "|"
                IsValid = False
            End If

            ' When asked, any stored row with the same Code and BranchCode counts as a duplicate.
            ' An empty result means the code is free.
            If pCheckCodeForDup Then
                rs = objMain.GetRecord(Code, BranchCode)
                If rs Is Nothing Or rs.Rows.Count = 0 Then

                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0150") & "|"
                    IsValid = False
                End If
            End If

            ' Trim makes a name made only of spaces fail as well.
            If IsDBNull(transportname) Or Trim(transportname) = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0151") & "|"
                IsValid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objMain = Nothing
            rs = Nothing
        End Try

    End Function

    Public Function GetUnAuthoList(ByVal BrCode As Integer) As DataTable

        Dim objMain As dTransportMaster

        Try

            objMain = New dTransportMaster

            GetUnAuthoList = objMain.GetUnAuthoList(BrCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoList", g_modName)
        Finally
            objMain = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Pass sets Status 1 and Reject sets Status 9, and both record iSpr as Supervisor. Any other
    ''' enum value changes neither field, but the record is still saved. For example, PassReject(5,
    ''' 12, 3, Pass) loads code 12 of branch 3, sets Status 1 and Supervisor 5, then updates. An
    ''' iSpr outside the Short range fails when it is assigned to Supervisor and is rethrown.
    ''' </summary>
    Public Function PassReject(ByVal iSpr As Integer, ByVal intTransNo As Short, ByVal BrCode As Integer, ByVal intPassReject As TransactionPassRejectEnum) As Boolean

        Try

            ' The result is False when no record is found or the update is not saved.
            PassReject = False

            If GetRecord(intTransNo, BrCode) = True Then
                If intPassReject = TransactionPassRejectEnum.Pass Then
                    Status = 1
                    Supervisor = iSpr
                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then
                    Supervisor = iSpr
                    Status = 9
                End If

                ' The update finds the row again using the Code and BranchCode that GetRecord just
                ' loaded, so it writes to the same record.
                If InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                    PassReject = True
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try


    End Function

End Class
