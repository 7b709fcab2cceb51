' Two business classes sit over the data-layer classes dCourierInward and dCourierMaster.
' bCourierInward holds one courier inward entry and bCourierMaster one courier company. Each class
' keeps the loaded row in rsMain. GetRecord fills the public properties from that row.
' InsertUpdateRecord copies the properties back into the row and hands the table to the data
' layer. Both classes read and write only Rows(0), so a save depends on rsMain holding the
' intended row at index 0, and every failure is rethrown through LANVOVEXError tagged with the
' class's gModuleName.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCourierInward : Inherits BusinessCommon

#Region "Module/Class Level Declarations "
    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError, so errors rethrown here carry this
    ''' class as their source.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bCourierInward)
    ''' <summary>
    ''' The table loaded by GetRecord or prepared by InsertUpdateRecord. FillProperties and FillRs
    ''' use only its first row, so the instance holds at most one working record at a time.
    ''' </summary>
    Private rsMain As DataTable
#End Region

#Region " Main Properties "
    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object because the value passes through GetDateForDB both when it is read from the row
    ''' and when it is written back, like EntryDate and CorrDate.
    ''' </summary>
    Public Property InwDate() As Object
        Get
            Return mvarInwDate
        End Get
        Set(ByVal value As Object)
            mvarInwDate = value
        End Set
    End Property
    Public Property PODNumber() As Integer
        Get
            Return mvarPODNumber
        End Get
        Set(ByVal value As Integer)
            mvarPODNumber = value
        End Set
    End Property
    Public Property CourierCode() As Integer
        Get
            Return mvarCourierCode
        End Get
        Set(ByVal value As Integer)
            mvarCourierCode = value
        End Set
    End Property
    Public Property Consignor() As String
        Get
            Return mvarConsignor
        End Get
        Set(ByVal value As String)
            mvarConsignor = value
        End Set
    End Property
    Public Property Consignee() As String
        Get
            Return mvarConsignee
        End Get
        Set(ByVal value As String)
            mvarConsignee = value
        End Set
    End Property
    Public Property NoOfPcs() As Integer
        Get
            Return mvarNoOfPcs
        End Get
        Set(ByVal value As Integer)
            mvarNoOfPcs = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property
    Public Property ChargesPaid() As Decimal
        Get
            Return mvarChargesPaid
        End Get
        Set(ByVal value As Decimal)
            mvarChargesPaid = value
        End Set
    End Property
    Public Property EntryOpr() As Integer
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property EntryDate() As Object
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property
    Public Property CorrOpr() As Integer
        Get
            Return mvarCorrOpr
        End Get
        Set(ByVal value As Integer)
            mvarCorrOpr = value
        End Set
    End Property
    Public Property CorrNode() As Integer
        Get
            Return mvarCorrNode
        End Get
        Set(ByVal value As Integer)
            mvarCorrNode = value
        End Set
    End Property
    Public Property CorrDate() As Object
        Get
            Return mvarCorrDate
        End Get
        Set(ByVal value As Object)
            mvarCorrDate = value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarInwDate As Object
    Private mvarPODNumber As Integer
    Private mvarCourierCode As Integer
    Private mvarConsignor As String
    Private mvarConsignee As String
    Private mvarNoOfPcs As Integer
    Private mvarRemarks As String
    Private mvarChargesPaid As Decimal
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer
    Private mvarStatus As Integer
    Private mvarEntryDate As Object
    Private mvarCorrOpr As Integer
    Private mvarCorrNode As Integer
    Private mvarCorrDate As Object

#End Region


#Region "Fill Properties and FillRecordset"
    ''' <summary>
    ''' Copies Rows(0) into the properties, turning DBNull numbers into 0 and DBNull strings into
    ''' "". There is no row-count check here, so an empty rsMain raises on Rows(0) and is rethrown.
    ''' GetRecord calls this only after confirming at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                InwDate = GetDateForDB(.Rows(0).Item("InwDate"))
                PODNumber = IIf(IsDBNull(.Rows(0).Item("PODNumber")), 0, .Rows(0).Item("PODNumber"))
                CourierCode = IIf(IsDBNull(.Rows(0).Item("CourierCode")), 0, .Rows(0).Item("CourierCode"))
                Consignor = IIf(IsDBNull(.Rows(0).Item("Consignor")), "", .Rows(0).Item("Consignor"))
                Consignee = IIf(IsDBNull(.Rows(0).Item("Consignee")), "", .Rows(0).Item("Consignee"))
                NoOfPcs = IIf(IsDBNull(.Rows(0).Item("NoOfPcs")), 0, .Rows(0).Item("NoOfPcs"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                ChargesPaid = IIf(IsDBNull(.Rows(0).Item("ChargesPaid")), 0, .Rows(0).Item("ChargesPaid"))
                EntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                EntryDate = GetDateForDB(.Rows(0).Item("EntryDate"))
                CorrOpr = IIf(IsDBNull(.Rows(0).Item("CorrOpr")), 0, .Rows(0).Item("CorrOpr"))
                CorrNode = IIf(IsDBNull(.Rows(0).Item("CorrNode")), 0, .Rows(0).Item("CorrNode"))
                CorrDate = GetDateForDB(.Rows(0).Item("CorrDate"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(FillProperties), gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every property into Rows(0) of rsMain, dates through GetDateForDB. Zero numbers and
    ''' empty strings are stored as 0 and "", not DBNull, which differs from bCourierMaster.FillRs.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = IIf(Auto = 0, 0, Auto)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0).Item("InwDate") = GetDateForDB(InwDate)
                .Rows(0).Item("PODNumber") = IIf(PODNumber = 0, 0, PODNumber)
                .Rows(0).Item("CourierCode") = IIf(CourierCode = 0, 0, CourierCode)
                .Rows(0).Item("Consignor") = IIf(Consignor = "", "", Consignor)
                .Rows(0).Item("Consignee") = IIf(Consignee = "", "", Consignee)
                .Rows(0).Item("NoOfPcs") = IIf(NoOfPcs = 0, 0, NoOfPcs)
                .Rows(0).Item("Remarks") = IIf(Remarks = "", "", Remarks)
                .Rows(0).Item("ChargesPaid") = IIf(ChargesPaid = 0, 0, ChargesPaid)
                .Rows(0).Item("EntryOpr") = IIf(EntryOpr = 0, 0, EntryOpr)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
                .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
                .Rows(0).Item("CorrOpr") = IIf(CorrOpr = 0, 0, CorrOpr)
                .Rows(0).Item("CorrNode") = IIf(CorrNode = 0, 0, CorrNode)
                .Rows(0).Item("CorrDate") = GetDateForDB(CorrDate)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(FillRs), gModuleName)
        End Try
    End Sub
#End Region

#Region "Get List of All records"
    ''' <summary>
    ''' Returns the data layer's list for the branch code as given. The local rsMain shadows the
    ''' field, so calling this leaves the loaded record untouched.
    ''' </summary>
    Public Function GetList(pBrCode As Integer) As DataTable

        Dim rsMain As New DataTable
        Dim objData As CBSData.dCourierInward = Nothing

        Try
            objData = New CBSData.dCourierInward
            rsMain = objData.GetList(pBrCode)

            Return rsMain

        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(GetList), gModuleName)


        Finally
            ' Finally runs after the return value has been captured, so clearing the locals does
            ' not take the table away from the caller.
            rsMain = Nothing
            objData = Nothing
        End Try

    End Function


#End Region

#Region "Get Record"
    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pAuto and fills the properties only when a
    ''' row comes back. On False the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional dt As DataTable = Nothing) As Boolean
        Try
            Dim objData As New CBSData.dCourierInward
            objData = New CBSData.dCourierInward
            ' The optional dt argument is not passed on; Nothing is sent to the data layer in its
            ' place.
            rsMain = objData.GetRecord(pAuto, Nothing)

            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If

            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(GetRecord), gModuleName)

        End Try

    End Function
#End Region

#Region "InsertUpdate"
    ''' <summary>
    ''' On Insert, the table is reloaded through GetRecord(0) and a blank row is appended. On other
    ''' modes the already loaded rsMain is reused, so GetRecord must have been called first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As New CBSData.dCourierInward
        Try
            Dim dr As DataRow

            objData = New CBSData.dCourierInward
            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The reload through GetRecord(0) supplies the table's columns. FillRs writes only
                ' Rows(0), so the appended row is the one saved only when this load returned no
                ' rows.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The result of the data layer's save is returned as is.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' The properties are refreshed from Rows(0) after the save, whether or not it returned
            ' True.
            FillProperties()

            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(InsertUpdateRecord), gModuleName)
        End Try
    End Function

#End Region

#Region "Auto No"
    ''' <summary>
    ''' Delegates to the data layer's GetAutoNo and returns its value unchanged.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim objData As New CBSData.dCourierInward
        Try
            AutoNo = objData.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(AutoNo), gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

#End Region



End Class

''' <summary>
''' Holds one courier company record. Not-found and validation messages go into ErrorStr; other
''' failures are rethrown through LANVOVEXError.
''' </summary>
Public Class bCourierMaster : Inherits BusinessCommon

#Region "Module/Class Level Declarations "
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bCourierMaster)
    Private rsMain As DataTable
    ''' <summary>
    ''' One data-layer instance is created per business object and reused by every call through the
    ''' objData property.
    ''' </summary>
    Private __objData As New dCourierMaster
    ''' <summary>
    ''' Filled by IsValid and by GetRecord when no row is found. Callers read it after a False
    ''' result. Exceptions are not recorded here.
    ''' </summary>
    Public ErrorStr As String
#End Region

#Region "Main Properties"
    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property
    Public Property CompanyName() As String
        Get
            Return mvarCompanyName
        End Get
        Set(ByVal value As String)
            mvarCompanyName = value
        End Set
    End Property
    Public Property WebAddress() As String
        Get
            Return mvarWebAddress
        End Get
        Set(ByVal value As String)
            mvarWebAddress = value
        End Set
    End Property
    Public Property EntryOpr() As Integer
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property CorrOpr() As Integer
        Get
            Return mvarCorrOpr
        End Get
        Set(ByVal value As Integer)
            mvarCorrOpr = value
        End Set
    End Property
    Public Property CorrNode() As Integer
        Get
            Return mvarCorrNode
        End Get
        Set(ByVal value As Integer)
            mvarCorrNode = value
        End Set
    End Property

    'local variable(s) to hold property value(s)
    Private mvarCode As Integer 'local copy
    Private mvarCompanyName As String 'local copy
    Private mvarWebAddress As String 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarStatus As Integer 'local copy
    Private mvarCorrOpr As Integer 'local copy
    Private mvarCorrNode As Integer 'local copy

    Private ReadOnly Property objData() As dCourierMaster
        Get
            Return __objData
        End Get
    End Property

#End Region

#Region "Fill Properties and FillRecordset"
    ''' <summary>
    ''' Guards against a missing or empty table, then fills from the first row. Calling this with no
    ''' data leaves every property unchanged instead of raising.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            Call FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(FillProperties), gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Strings are trimmed. Each numeric audit column maps DBNull to 0, so a column written as
    ''' DBNull by FillRs reads back as 0.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' Code is the one column read without a null check, so a DBNull here fails the
            ' conversion and is rethrown through LANVOVEXError.
            Code = dr("Code")
            CompanyName = dr("CompanyName").ToString.Trim
            WebAddress = dr("WebAddress").ToString.Trim
            If dr.IsNull("EntryOpr") Then
                EntryOpr = 0
            Else
                EntryOpr = dr("EntryOpr")
            End If
            If dr.IsNull("EntryNode") Then
                EntryNode = 0
            Else
                EntryNode = dr("EntryNode")
            End If
            If dr.IsNull("Status") Then
                Status = 0
            Else
                Status = dr("Status")
            End If
            If dr.IsNull("CorrOpr") Then
                CorrOpr = 0
            Else
                CorrOpr = dr("CorrOpr")
            End If
            If dr.IsNull("CorrNode") Then
                CorrNode = 0
            Else
                CorrNode = dr("CorrNode")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(FillProperties), gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            Call FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(FillRs), gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Code is never written, so the row keeps whatever key value it already holds, and on insert
    ''' that is left to the table and data layer. A blank or whitespace-only WebAddress becomes
    ''' DBNull.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            dr("CompanyName") = CompanyName
            If IsNothing(WebAddress) OrElse WebAddress.Trim.Length = 0 Then
                dr("WebAddress") = DBNull.Value
            Else
                dr("WebAddress") = WebAddress.Trim
            End If
            ' Any value of zero or below is stored as DBNull. For example EntryOpr = -1 is saved
            ' as DBNull and reads back as 0 through FillProperties. The same rule holds for the
            ' four numeric columns that follow.
            If EntryOpr <= 0 Then
                dr("EntryOpr") = DBNull.Value
            Else
                dr("EntryOpr") = EntryOpr
            End If
            If EntryNode <= 0 Then
                dr("EntryNode") = DBNull.Value
            Else
                dr("EntryNode") = EntryNode
            End If
            If Status <= 0 Then
                dr("Status") = DBNull.Value
            Else
                dr("Status") = Status
            End If
            If CorrOpr <= 0 Then
                dr("CorrOpr") = DBNull.Value
            Else
                dr("CorrOpr") = CorrOpr
            End If
            If CorrNode <= 0 Then
                dr("CorrNode") = DBNull.Value
            Else
                dr("CorrNode") = CorrNode
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(FillRs), gModuleName)
        End Try
    End Sub
#End Region

#Region "Is Valid"
    ''' <summary>
    ''' Only CompanyName is checked. ErrorStr is reset first, so a message left by an earlier call
    ''' does not make this return False.
    ''' </summary>
    Public Function IsValid() As Boolean
        IsValid = False
        Try
            ErrorStr = ""
            If IsNothing(CompanyName) OrElse CompanyName.Trim.Length = 0 Then ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0599")
            If ErrorStr.Trim.Length = 0 Then IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(IsValid), gModuleName)
        End Try
    End Function
#End Region

#Region "Get Record"
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            ' rsMain is replaced even when nothing is found, so a later update works on the empty
            ' or missing table and FillRs then skips writing.
            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ' On a miss the properties keep their previous values; only ErrorStr changes.
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                GetRecord = False
            Else
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(GetRecord), gModuleName)
        End Try
    End Function
#End Region

#Region "Insert Update"
    ''' <summary>
    ''' Unlike bCourierInward, the properties are refreshed only after a save that returns True, so
    ''' after a failed save they still hold what the caller set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' This reload also sets ErrorStr to the not-found message whenever it finds no
                ' row, so ErrorStr may be non-empty even after a successful insert.
                Call GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
                ' Forcing Status to 0 makes FillRs store DBNull in the Status column of the new
                ' row, because zero falls under the <= 0 rule.
                Status = 0
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(InsertUpdateRecord), gModuleName)
        End Try
    End Function
#End Region

#Region "Get List of All records"
    ''' <summary>
    ''' Returns the data layer's full list unchanged, with no filtering or copying here.
    ''' </summary>
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, NameOf(GetList), gModuleName)
        End Try
    End Function
#End Region

End Class
