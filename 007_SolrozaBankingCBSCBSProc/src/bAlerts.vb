''' <summary>
''' Holds one alert record whose properties mirror the columns of the single-row table rsMain.
''' GetRecord loads that row through CBSData.dAlerts and copies it into the properties with
''' FillProperties. InsertUpdateRecord copies the properties back with FillRs and saves through the
''' same data class. The two copies map nulls both ways: DBNull reads as 0, "" or DBNull.Value, and
''' most zeros and empty strings are written as DBNull. The remaining methods forward directly to
''' dAlerts, and every method but SendPromoSchemeMessage passes on the UseMobileServer flag chosen
''' at construction.
''' </summary>
Public Class bAlerts
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch, so rethrown errors identify
    ''' this class as their source.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAlerts"

    Private mvarAuto As Integer 'local copy
    Private mvarCustomerNumber As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarMobileNumber As String 'local copy
    Private mvaremail As String 'local copy
    ''' <summary>
    ''' Typed Object so it can hold either a date or DBNull.Value, which is what FillProperties
    ''' stores when the column is null; FillRs tests it with IsDateNull before writing.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarNodeID As Short 'local copy
    Private mvarUserID As Integer 'local copy
    Private mvarModuleID As Integer 'local copy
    Private mvarVoucherTakeFrom As Integer 'local copy
    Private mvarVoucherType As Integer 'local copy
    Private mvarMessage As String 'local copy
    Private mvarMobileAlert As Short 'local copy
    Private mvareBankingAlert As Short 'local copy
    Private mvaremailAlert As Short 'local copy
    Private mvareBankingCount As Short 'local copy
    ''' <summary>
    ''' Like EntryDate, SMSSentDate and EmailSentDate hold a date or DBNull.Value rather than a
    ''' DateTime.
    ''' </summary>
    Private mvarSMSSentDate As Object 'local copy
    Private mvarEmailSentDate As Object 'local copy
    Private mvarPriority As Short 'local copy
    Private mvarProviderId As Short 'local copy
    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. It stays
    ''' Nothing until GetRecord or the first InsertUpdateRecord runs, and both fill methods read or
    ''' write only Rows(0).
    ''' </summary>
    Private rsMain As DataTable
    Private mvarAlertType As Short 'local copy
    Private mvarUseMobileServer As Boolean
    Private mvarDailyAuto As Integer
    Private mvarEmailSubject As String

    '$Auto Code starts
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property CustomerNumber() As Integer
        Get
            CustomerNumber = mvarCustomerNumber
        End Get
        Set(ByVal value As Integer)
            mvarCustomerNumber = value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property
    Public Property MobileNumber() As String
        Get
            MobileNumber = mvarMobileNumber
        End Get
        Set(ByVal value As String)
            mvarMobileNumber = value
        End Set
    End Property
    Public Property email() As String
        Get
            email = mvaremail
        End Get
        Set(ByVal value As String)
            mvaremail = value
        End Set
    End Property
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property
    Public Property NodeID() As Short
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal value As Short)
            mvarNodeID = value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            UserID = mvarUserID
        End Get
        Set(ByVal value As Integer)
            mvarUserID = value
        End Set
    End Property
    Public Property ModuleID() As Integer
        Get
            ModuleID = mvarModuleID
        End Get
        Set(ByVal value As Integer)
            mvarModuleID = value
        End Set
    End Property
    Public Property VoucherTakeFrom() As Integer
        Get
            VoucherTakeFrom = mvarVoucherTakeFrom
        End Get
        Set(ByVal value As Integer)
            mvarVoucherTakeFrom = value
        End Set
    End Property
    Public Property VoucherType() As Integer
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal value As Integer)
            mvarVoucherType = value
        End Set
    End Property
    Public Property Message() As String
        Get
            Message = mvarMessage
        End Get
        Set(ByVal value As String)
            mvarMessage = value
        End Set
    End Property
    Public Property MobileAlert() As Short
        Get
            MobileAlert = mvarMobileAlert
        End Get
        Set(ByVal value As Short)
            mvarMobileAlert = value
        End Set
    End Property
    Public Property eBankingAlert() As Short
        Get
            eBankingAlert = mvareBankingAlert
        End Get
        Set(ByVal value As Short)
            mvareBankingAlert = value
        End Set
    End Property
    Public Property emailAlert() As Short
        Get
            emailAlert = mvaremailAlert
        End Get
        Set(ByVal value As Short)
            mvaremailAlert = value
        End Set
    End Property
    Public Property eBankingCount() As Short
        Get
            eBankingCount = mvareBankingCount
        End Get
        Set(ByVal value As Short)
            mvareBankingCount = value
        End Set
    End Property
    Public Property SMSSentDate() As Object
        Get
            SMSSentDate = mvarSMSSentDate
        End Get
        Set(ByVal value As Object)
            mvarSMSSentDate = value
        End Set
    End Property
    Public Property EmailSentDate() As Object
        Get
            EmailSentDate = mvarEmailSentDate
        End Get
        Set(ByVal value As Object)
            mvarEmailSentDate = value
        End Set
    End Property
    Public Property Priority() As Short
        Get
            Priority = mvarPriority
        End Get
        Set(ByVal value As Short)
            mvarPriority = value
        End Set
    End Property
    Public Property ProviderId() As Short
        Get
            ProviderId = mvarProviderId
        End Get
        Set(ByVal value As Short)
            mvarProviderId = value
        End Set
    End Property
    Public Property AlertType() As Short
        Get
            AlertType = mvarAlertType
        End Get
        Set(ByVal value As Short)
            mvarAlertType = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by the constructor and passed to the data objects created in GetRecord,
    ''' InsertUpdateRecord, GetPendingAlerts, UpdateSendStatus and IsAlertAlreadySent.
    ''' </summary>
    Protected ReadOnly Property UseMobileServer() As Boolean
        Get
            UseMobileServer = mvarUseMobileServer
        End Get
    End Property

    Public Property DailyAuto() As Integer
        Get
            Return mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property

    Public Property EmailSubject() As String
        Get
            Return mvarEmailSubject
        End Get
        Set(ByVal value As String)
            mvarEmailSubject = value
        End Set
    End Property

    '$Auto Code ends      
    Public Sub New(ByVal pUseMobileServer As Boolean)
        ' The flag is fixed here for the object's lifetime; the parameterless constructor below
        ' chains to this one with False.
        mvarUseMobileServer = pUseMobileServer
    End Sub
    Public Sub New()
        Me.New(False)
    End Sub
    ''' <summary>
    ''' Copies Rows(0) into the properties, turning DBNull into 0 for numbers, "" for strings and
    ''' DBNull.Value for dates. IIf evaluates both branches, which is harmless here because each
    ''' branch only reads the same cell. If the table has no rows, Rows(0) throws and the exception
    ''' is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                CustomerNumber = IIf(IsDBNull(.Rows(0).Item("CustomerNumber")), 0, .Rows(0).Item("CustomerNumber"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                MobileNumber = IIf(IsDBNull(.Rows(0).Item("MobileNumber")), "", .Rows(0).Item("MobileNumber"))
                email = IIf(IsDBNull(.Rows(0).Item("email")), "", .Rows(0).Item("email"))
                EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), DBNull.Value, .Rows(0).Item("EntryDate"))
                NodeID = IIf(IsDBNull(.Rows(0).Item("NodeID")), 0, .Rows(0).Item("NodeID"))
                UserID = IIf(IsDBNull(.Rows(0).Item("UserID")), 0, .Rows(0).Item("UserID"))
                ModuleID = IIf(IsDBNull(.Rows(0).Item("ModuleID")), 0, .Rows(0).Item("ModuleID"))
                VoucherTakeFrom = IIf(IsDBNull(.Rows(0).Item("VoucherTakeFrom")), 0, .Rows(0).Item("VoucherTakeFrom"))
                VoucherType = IIf(IsDBNull(.Rows(0).Item("VoucherType")), 0, .Rows(0).Item("VoucherType"))
                Message = IIf(IsDBNull(.Rows(0).Item("Message")), "", .Rows(0).Item("Message"))
                MobileAlert = IIf(IsDBNull(.Rows(0).Item("MobileAlert")), 0, .Rows(0).Item("MobileAlert"))
                eBankingAlert = IIf(IsDBNull(.Rows(0).Item("eBankingAlert")), 0, .Rows(0).Item("eBankingAlert"))
                emailAlert = IIf(IsDBNull(.Rows(0).Item("emailAlert")), 0, .Rows(0).Item("emailAlert"))
                eBankingCount = IIf(IsDBNull(.Rows(0).Item("eBankingCount")), 0, .Rows(0).Item("eBankingCount"))
                SMSSentDate = IIf(IsDBNull(.Rows(0).Item("SMSSentDate")), DBNull.Value, .Rows(0).Item("SMSSentDate"))
                EmailSentDate = IIf(IsDBNull(.Rows(0).Item("EmailSentDate")), DBNull.Value, .Rows(0).Item("EmailSentDate"))
                Priority = IIf(IsDBNull(.Rows(0).Item("Priority")), 0, .Rows(0).Item("Priority"))
                ProviderId = IIf(IsDBNull(.Rows(0).Item("ProviderId")), 0, .Rows(0).Item("ProviderId"))
                AlertType = IIf(IsDBNull(.Rows(0).Item("AlertType")), 0, .Rows(0).Item("AlertType"))
                DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
                EmailSubject = IIf(IsDBNull(.Rows(0).Item("EmailSubject")), "", .Rows(0).Item("EmailSubject"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: zeros and empty strings become DBNull, so a value round-trips.
    ''' For example, CustomerNumber 0 is written as DBNull and reads back as 0. MobileNumber "0" is
    ''' also stored as null. Auto, Priority, ProviderId, AlertType and DailyAuto are written as they
    ''' are, so a 0 there is saved as 0 rather than null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = Auto_Renamed
                .Rows(0).Item("CustomerNumber") = IIf(CustomerNumber = 0, DBNull.Value, CustomerNumber)
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("MobileNumber") = IIf(MobileNumber = "" Or MobileNumber = "0", DBNull.Value, MobileNumber)
                .Rows(0).Item("email") = IIf(email = "", DBNull.Value, email)
                .Rows(0).Item("EntryDate") = IIf(IsDateNull(EntryDate), DBNull.Value, EntryDate)
                .Rows(0).Item("NodeID") = IIf(NodeID = 0, DBNull.Value, NodeID)
                .Rows(0).Item("UserID") = IIf(UserID = 0, DBNull.Value, UserID)
                .Rows(0).Item("ModuleID") = IIf(ModuleID = 0, DBNull.Value, ModuleID)
                .Rows(0).Item("VoucherTakeFrom") = IIf(VoucherTakeFrom = 0, DBNull.Value, VoucherTakeFrom)
                .Rows(0).Item("VoucherType") = IIf(VoucherType = 0, DBNull.Value, VoucherType)
                .Rows(0).Item("Message") = IIf(Message = "", DBNull.Value, Message)
                .Rows(0).Item("MobileAlert") = IIf(MobileAlert = 0, DBNull.Value, MobileAlert)
                .Rows(0).Item("eBankingAlert") = IIf(eBankingAlert = 0, DBNull.Value, eBankingAlert)
                .Rows(0).Item("emailAlert") = IIf(emailAlert = 0, DBNull.Value, emailAlert)
                .Rows(0).Item("eBankingCount") = IIf(eBankingCount = 0, DBNull.Value, eBankingCount)
                .Rows(0).Item("SMSSentDate") = IIf(IsDateNull(SMSSentDate), DBNull.Value, SMSSentDate)
                .Rows(0).Item("EmailSentDate") = IIf(IsDateNull(EmailSentDate), DBNull.Value, EmailSentDate)
                ' Writes the backing field directly; it holds the same value the Priority property
                ' returns.
                .Rows(0).Item("Priority") = mvarPriority
                .Rows(0).Item("ProviderId") = ProviderId
                .Rows(0).Item("AlertType") = AlertType
                .Rows(0).Item("DailyAuto") = DailyAuto
                .Rows(0).Item("EmailSubject") = IIf(EmailSubject = "", DBNull.Value, EmailSubject)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returned at least one row. In either case rsMain is
    ''' replaced by the returned table, so a failed lookup leaves an empty table with the column
    ''' layout. The properties then keep whatever values they had before.
    ''' </summary>
    Public Function GetRecord(ByVal iAuto As Int32) As Boolean
        Dim vResult As Boolean
        Dim objAlerts As CBSData.dAlerts

        Try
            objAlerts = New CBSData.dAlerts(UseMobileServer)
            rsMain = objAlerts.GetRecord(iAuto, Nothing, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                vResult = True
            End If
            objAlerts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return vResult
    End Function
    ''' <summary>
    ''' On Insert, channels without an address are switched off before saving. Because the method
    ''' returns True both when it skips the save and when the save succeeds, callers cannot tell the
    ''' two cases apart from the result. UpdateMode is ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim vResult As Boolean
        Dim objAlerts As CBSData.dAlerts
        Try
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Appending "" turns Nothing into "" before Val, which reads only the leading
                ' numeric part. So "", "0" and "abc" all give 0 and clear MobileAlert, while
                ' "98765" keeps it.
                If Val(MobileNumber & "") = 0 Then
                    MobileAlert = 0
                End If
                If email = "" Then
                    emailAlert = 0
                End If
                ' With no channel left there is nothing to send, so no row is written.
                If MobileAlert = 0 And emailAlert = 0 And eBankingAlert = 0 Then
                    Return True
                ElseIf DailyAuto > 0 AndAlso IsAlertAlreadySent(DailyAuto, EntryDate) Then
                    Return True
                End If
            End If

            objAlerts = New CBSData.dAlerts(UseMobileServer)

            ' Fetching key -1 replaces the new DataTable with the data layer's table to obtain its
            ' columns. If a row did come back, FillProperties would overwrite the caller's
            ' property values before FillRs runs.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(-1)
            End If

            ' Insert discards any loaded rows, and AcceptChanges commits that removal before one
            ' fresh row is added for FillRs. In Update mode no row is added, so the row from an
            ' earlier GetRecord is edited in place. Without a prior successful GetRecord, Rows(0)
            ' does not exist and FillRs throws.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsMain.AcceptChanges()
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()
            vResult = objAlerts.InsertUpdateRecord(rsMain)
            ' Re-reads Rows(0) after the save, so the properties match the row as it stands in
            ' rsMain after the data call, including the null mapping.
            FillProperties()
            objAlerts = Nothing
            Return vResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objAlerts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the data layer. Inside this method the AlertType parameter hides the AlertType
    ''' property. CLng rounds iAcno to the nearest whole number, with halves going to the even
    ''' neighbour: 12.5 gives 12 and 13.5 gives 14. PriorityType and ProviderCode default to 1.
    ''' </summary>
    Public Function GetPendingAlerts(ByVal AlertType As Solroza.Banking.CBS.Enums.EnumClass.AlertTypesEnum, ByVal CustomerID As Integer, ByVal iAcno As Double, Optional ByVal PriorityType As Short = 1, Optional ByVal ProviderCode As Short = 1) As DataTable
        Try
            Return (New CBSData.dAlerts(UseMobileServer)).GetPendingAlerts(AlertType, CustomerID, CLng(iAcno), PriorityType, ProviderCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingAlerts", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards iAuto to the data layer and returns its result unchanged. It does not touch rsMain
    ''' or the properties.
    ''' </summary>
    Public Function UpdateSendStatus(ByVal iAuto As Integer) As Boolean
        Dim vResult As Boolean
        Dim objAlerts As CBSData.dAlerts

        Try
            objAlerts = New CBSData.dAlerts(UseMobileServer)

            If objAlerts IsNot Nothing Then
                vResult = objAlerts.UpdateSendStatus(iAuto)
            End If
            
            Return vResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSendStatus", gModuleName)
        Finally
            objAlerts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other methods, this one builds dAlerts with its parameterless constructor, so the
    ''' UseMobileServer flag of this instance is not passed on. All parameters go through unchanged
    ''' and the data layer's result is returned.
    ''' </summary>
    Public Function SendPromoSchemeMessage(ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, ByVal pCustBaseType As Integer, ByVal pAcBaseType As Integer, ByVal pMessage As String, ByVal pEntryDate As DateTime, ByVal pEntryNode As Integer, ByVal pOpr As Integer, ByVal pSendBy As Short) As Boolean
        Dim vResult As Boolean = False
        Try
            Dim objData As New CBSData.dAlerts
            vResult = objData.SendPromoSchemeMessage(pFromCustNo, pToCustNo, pCustBaseType, pAcBaseType, pMessage, pEntryDate, pEntryNode, pOpr, pSendBy)
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SendPromoSchemeMessage", gModuleName)
        End Try

        Return vResult
    End Function

    ''' <summary>
    ''' Called by InsertUpdateRecord during Insert with DailyAuto and EntryDate, and can also be
    ''' called on its own. The answer comes entirely from the data layer.
    ''' </summary>
    Public Function IsAlertAlreadySent(ByVal pDailyAuto As Integer, ByVal pTrnDate As DateTime) As Boolean
        Dim vResult As Boolean = False
        Try
            Dim objData As New CBSData.dAlerts(UseMobileServer)
            vResult = objData.IsAlertAlreadySent(pDailyAuto, pTrnDate)
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAlertAlreadySent", gModuleName)
        End Try

        Return vResult
    End Function
End Class
