' Holds one mobile log row as properties and loads or saves it through a dMobileLog that each
' method creates with the UseMobileServer flag. GetRecord puts the data layer's table in rsMain
' and copies row 0 into the fields with FillProperties. InsertUpdateRecord copies the fields back
' into row 0 with FillRs and hands the whole table to the data layer. Because rsMain lives between
' calls, an update relies on an earlier GetRecord. The list methods return Nothing instead of an
' empty table. Errors are rethrown through LANVOVEXError, tagged with the method name and module.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bMobileLog
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMobileLog"

    '''  declare variables 
    Private mvarAuto As Int32
    ''' <summary>
    ''' Both dates are held as Object and go through GetDateForDB in each direction, when read from
    ''' the row and when written back.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarAcNo As Double
    Private mvarMobileNo As String
    Private mvarSMSRec As String
    Private mvarSMSSend As String
    Private mvarEndDate As Object
    Private mvarStatus As Int16
    Private mvarBalance As Decimal
    Private mvarProviderID As Int16

    '''  declare recordset 
    Dim rsMain As DataTable
    ''' <summary>
    ''' rsMain and dr live between calls: GetRecord replaces rsMain, and FillRs and
    ''' InsertUpdateRecord point dr at rows of it.
    ''' </summary>
    Dim dr As DataRow

    ''' <summary>
    ''' Set once in the constructor and handed to every dMobileLog this class creates; the
    ''' parameterless constructor passes False.
    ''' </summary>
    Private mvarUseMobileServer As Boolean

    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property

    Public Property Startdate() As Object
        Get
            Startdate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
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

    Public Property MobileNo() As String
        Get
            MobileNo = mvarMobileNo
        End Get
        Set(ByVal Value As String)
            mvarMobileNo = Value
        End Set
    End Property

    Public Property SMSRec() As String
        Get
            SMSRec = mvarSMSRec
        End Get
        Set(ByVal Value As String)
            mvarSMSRec = Value
        End Set
    End Property
    
    Public Property SMSSend() As String
        Get
            SMSSend = mvarSMSSend
        End Get
        Set(ByVal Value As String)
            mvarSMSSend = Value
        End Set
    End Property

    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal Value As Object)
            mvarEndDate = Value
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

     Public Property Balance() As Decimal
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarBalance = Value
        End Set
    End Property

    Public Property ProviderID() As Int16
        Get
            ProviderID = mvarProviderID
        End Get
        Set(ByVal Value As Int16)
            mvarProviderID = Value
        End Set
    End Property
   
    Protected ReadOnly Property UseMobileServer() As Boolean
        Get
            Return mvarUseMobileServer
        End Get
    End Property

    Sub New(ByVal pUseMobileServer As Boolean)
        MyBase.New()
        mvarUseMobileServer = pUseMobileServer
    End Sub

    Sub New()
        MyClass.New(False)
    End Sub

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, reading DBNull as 0 for numbers and "" for text, so
    ''' a null MobileNo comes back as "". An empty table makes the Rows(0) access throw, and the
    ''' error is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                StartDate = GetDateForDB(.Rows(0).Item("StartDate"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                MobileNo = IIf(IsDBNull(.Rows(0).Item("MobileNo")), "", .Rows(0).Item("MobileNo"))
                SMSRec = IIf(IsDBNull(.Rows(0).Item("SMSRec")), "", .Rows(0).Item("SMSRec"))
                SMSSend = IIf(IsDBNull(.Rows(0).Item("SMSSend")), "", .Rows(0).Item("SMSSend"))
                EndDate = GetDateForDB(.Rows(0).Item("EndDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                mvarBalance = IIf(IsDBNull(.Rows(0).Item("Balance")), 0, .Rows(0).Item("Balance"))
                mvarProviderID = IIf(IsDBNull(.Rows(0).Item("ProviderID")), 0, .Rows(0).Item("ProviderID"))
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties into row 0. An AcNo of 0 and empty strings are stored as DBNull, so
    ''' a null read as 0 or "" saves back as null. Status, Balance and ProviderID are written as
    ''' they are, so 0 stays 0. The Auto column is never written here.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("StartDate") = GetDateForDB(Startdate)
            dr("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
            dr("MobileNo") = IIf(MobileNo = "", DBNull.Value, MobileNo)
            dr("SMSRec") = IIf(SMSRec = "", DBNull.Value, SMSRec)
            dr("SMSSend") = IIf(SMSSend = "", DBNull.Value, SMSSend)
            dr("EndDate") = GetDateForDB(EndDate)
            dr("Status") = Status
            dr("Balance") = mvarBalance
            dr("ProviderID") = mvarProviderID
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Any non-zero row count is True in the If. With no rows the function ends without a Return
    ''' and yields False; rsMain then holds the empty table and the fields keep their old values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32) As Boolean
        Dim objData As dMobileLog
        Try
            objData = New dMobileLog(UseMobileServer)

            rsMain = objData.GetRecord(pAuto)

            If rsMain.Rows.Count Then

                FillProperties()

                Return True
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dMobileLog
        Try
            objData = New dMobileLog(UseMobileServer)
            ' For an update, rsMain must already hold the row from GetRecord, because FillRs
            ' writes row 0 of it. For an insert, or when nothing was loaded, GetRecord(0) refills
            ' rsMain from the data layer and a blank row is appended to it.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                'NEED A NEW RECORD SET
                GetRecord(0)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            ' The whole table goes to the data layer. The fields are re-read from row 0 only when
            ' the save succeeds; on failure they keep the caller's values.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetPendingList() As DataTable
        Dim objData As dMobileLog
        Dim rs As DataTable
        Try
            objData = New dMobileLog(UseMobileServer)
            rs = objData.GetPendingList
            ' An empty result is returned as Nothing, so callers must test for Nothing rather than
            ' for zero rows. Setting rs to Nothing in Finally leaves the returned table untouched.
            If rs.Rows.Count > 0 Then
                Return rs
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingList", g_modName)
        Finally
            objData = Nothing
            rs = Nothing
        End Try
    End Function

    Public Function GetLastAuto() As Int32
        Dim objData As dMobileLog
        Try
            objData = New dMobileLog(UseMobileServer)
            Return objData.GetLastAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastAuto", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The customer or account range and the optional dates are passed to the data layer unchanged,
    ''' with no checking done here.
    ''' </summary>
    Public Function GetReportRS(ByVal CustOrAcWise As Int16, ByVal StCustno As Double, ByVal EndCustNo As Double, Optional ByVal Stdate As Object = Nothing, Optional ByVal EndDate As Object = Nothing) As DataTable

        Dim objData As dMobileLog
        Try

            objData = New dMobileLog(UseMobileServer)

            Return objData.GetReportRS(CustOrAcWise, StCustno, EndCustNo, Stdate, EndDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReportRS", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetPendingListForProvider(ByVal pProvider As Integer) As DataTable
        Dim objData As dMobileLog
        Dim rs As DataTable
        Try
            objData = New dMobileLog(UseMobileServer)
            rs = objData.GetPendingListForProvider(pProvider)
            ' The same rule as GetPendingList applies: a provider with no pending rows gives
            ' Nothing.
            If rs.Rows.Count > 0 Then
                Return rs
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingListForProvider", g_modName)
        Finally
            objData = Nothing
            rs = Nothing
        End Try
    End Function
End Class
