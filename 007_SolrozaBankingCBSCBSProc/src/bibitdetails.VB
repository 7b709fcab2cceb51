Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bibitdetails
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bibitdetails"

    Private mvarCode As Integer
Private mvarDescription As String
Private mvarType As Short
Private mvarAcNo As Double
Private mvarYear As Integer
Private mvarLastNumber As Integer
Private mvarSubTrCode As String
Private mvarOperator As Short
Private mvarSupervisor As Short
Private mvarIsAuthorised As Byte
Private mvarStatus As Byte
    Dim lgOldLastNumber As Integer
    Dim rsMain As New DataTable
    Public ErrorStr As String

Public Property Code() As Integer
   Get
       Code = mvarCode
   End Get
   Set(ByVal Value As Integer)
       mvarCode = Value
   End Set
End Property
Public Property Description() As String
   Get
       Description = mvarDescription
   End Get
   Set(ByVal Value As String)
       mvarDescription = Value
   End Set
End Property
Public Property IBITType() As Short
   Get
       IBITType = mvarType
   End Get
   Set(ByVal Value As Short)
       mvarType = Value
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
Public Property Year_Renamed() As Integer
   Get
       Year_Renamed = mvarYear
   End Get
   Set(ByVal Value As Integer)
       mvarYear = Value
   End Set
End Property
Public Property LastNumber() As Integer
   Get
       LastNumber = mvarLastNumber
   End Get
   Set(ByVal Value As Integer)
       mvarLastNumber = Value
   End Set
End Property
Public Property SUBTRCODE() As String
   Get
       SUBTRCODE = mvarSubTrCode
   End Get
   Set(ByVal Value As String)
       mvarSubTrCode = Value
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
Public Property IsAuthorised() As Byte
   Get
       IsAuthorised = mvarIsAuthorised
   End Get
   Set(ByVal Value As Byte)
       mvarIsAuthorised = Value
   End Set
End Property
Public Property Status() As Byte
   Get
       Status = mvarStatus
   End Get
   Set(ByVal Value As Byte)
       mvarStatus = Value
   End Set
End Property
   Private Sub FillProperties()
       Try
           With rsMain
               Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
               Description = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
               IBITType = IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
               AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
               Year_Renamed = IIf(IsDBNull(.Rows(0).Item("Year")), 0, .Rows(0).Item("Year"))
               LastNumber = IIf(IsDBNull(.Rows(0).Item("LastNumber")), 0, .Rows(0).Item("LastNumber"))
               SUBTRCODE = IIf(IsDBNull(.Rows(0).Item("SubTrCode")), "", .Rows(0).Item("SubTrCode"))
               Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
               Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
               IsAuthorised = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
               Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
           End With
       Catch ex As Exception
           Throw LANVOVEXError(ex, "FillProperties", g_modName)
       End Try
   End Sub

   Private Sub FillRs()
       Try
           With rsMain
               .Rows(0).Item("Code") = Code
               .Rows(0).Item("Description") = IIf(Description = "", DBNull.Value, Description)
               .Rows(0).Item("Type") = IIf(IBITType = 0, DBNull.Value, IBITType)
               .Rows(0).Item("Acno") = IIf(AcNo = 0, DBNull.Value, AcNo)
               .Rows(0).Item("Year") = IIf(Year_Renamed = 0, DBNull.Value, Year_Renamed)
               .Rows(0).Item("LastNumber") = IIf(LastNumber = 0, DBNull.Value, LastNumber)
               .Rows(0).Item("SubTrCode") = IIf(SUBTRCODE = "", DBNull.Value, SUBTRCODE)
               .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, 0, Operator_Renamed)
               .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)
               .Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, 0, IsAuthorised)
               .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
           End With
       Catch ex As Exception
           Throw LANVOVEXError(ex, "FiilRs", g_modName)
       End Try
   End Sub

   Public Function GetRecord(ByRef iCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
       Dim obj As dIBITDetails
       obj = New dIBITDetails
       Try
           obj = New dIBITDetails
           rsMain = obj.GetRecord(iCode)
           If rsMain.Rows.Count Then
               FillProperties()
               lgOldLastNumber = LastNumber
               Return True
           End If
           obj = Nothing
       Catch ex As Exception
           Throw LANVOVEXError(ex, "GetRecord", g_modName)
       End Try
   End Function

   Public Function GetList(Optional ByRef ListType As Object = Nothing, Optional ByVal pCurrency As String = "") As DataTable
       Dim obj As dIBITDetails
       obj = New dIBITDetails
       Try
            obj = New dIBITDetails
           If IsNothing(ListType) Then
               Return obj.GetList()
           Else
               Return obj.GetList(ListType, pCurrency)
           End If
       Catch ex As Exception
           Throw LANVOVEXError(ex, "GetList", g_modName)
       End Try
   End Function

   Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
       Dim ObjIbitData As dIBITDetails
       ObjIbitData = New dIBITDetails
       Dim Newrow As DataRow
       Try
           ObjIbitData = New dIBITDetails
           If UpdateMode = DataUpdateEnum.Insert Then
               rsMain = New DataTable
               GetRecord(0)
               Newrow = rsMain.NewRow
               rsMain.Rows.Add(Newrow)
           Else
               If AcNo <> rsMain.Rows(0).Item("AcNo") Then
                   'cannot change ibit account number;
                   ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0848")
                   Return False
               End If
               If LastNumber <> lgOldLastNumber Then
                   If isLastNumberUsed() Then
                       'cannot change last number;
                       ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0849")
                       Return False
                   End If
               End If
                Call RecordChanges()
           End If
           FillRs()
           If ObjIbitData.InsertUpdateRecord(rsMain) Then
               FillProperties()
               Return True
           End If
           ObjIbitData = Nothing
       Catch ex As Exception
           Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
       End Try
   End Function
    Private Sub RecordChanges()
        Const mModuleID As Short = 9999
        Dim PrevDate As Object
        Dim lngRNO, intCancelFlag As Integer
        Const intReversalEntryFlag As Short = 1
        Dim bCmd As bRunningNumbers
        Dim oChange As DataTable
        Dim OldType As Short
        Dim oldDescription, SaveOldSubtrCode As String
        Dim OldIsAuthorised, OldOperator, OldStatus As Byte
        Dim OldAcNo As Double
        Dim OldLastNumber, OldYear As Integer
        Dim bChanges As bChangeHistory
        Dim blnChanges As Boolean
        Try
            PrevDate = FetchWorkingDate(mModuleID)
            bCmd = New bRunningNumbers
            lngRNO = bCmd.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                oldDescription = IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description"))
                OldType = IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
                OldAcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                OldYear = IIf(IsDBNull(.Rows(0).Item("Year")), 0, .Rows(0).Item("Year"))
                OldLastNumber = IIf(IsDBNull(.Rows(0).Item("LastNumber")), 0, .Rows(0).Item("LastNumber"))
                SaveOldSubtrCode = IIf(IsDBNull(.Rows(0).Item("SubTrCode")), "", .Rows(0).Item("SubTrCode"))
                OldStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                bChanges = New bChangeHistory
                With bChanges
                    intCancelFlag = 1
                    If oldDescription <> Description Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "Description", oldDescription, "Old Description: " & oldDescription, Description, "New Description: " & Description, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                    If OldType <> IBITType Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "Type", OldType, "Old Type: " & OldType, IBITType, "New Type: " & IBITType, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                    If OldAcNo <> AcNo Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "AcNo", OldAcNo, "Old AcNo: " & OldAcNo, AcNo, "New AcNo: " & AcNo, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                    If OldYear <> Year_Renamed Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "Year", OldYear, "Old Year: " & OldYear, Year_Renamed, "New Year: " & Year_Renamed, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                    If OldLastNumber <> LastNumber Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "LastNumber", OldLastNumber, "Old LastNumber: " & OldLastNumber, LastNumber, "New LastNumber: " & LastNumber, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                    If SaveOldSubtrCode <> SUBTRCODE Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "SubTrCode", SaveOldSubtrCode, "Old SubTrCode: " & SaveOldSubtrCode, SUBTRCODE, "New SubTrCode: " & SUBTRCODE, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                    If OldStatus <> Status Then
                        blnChanges = True
                        .AddChanges(mModuleID, lngRNO, "IBITDetails", "Status", OldStatus, "Old Status: " & OldStatus, Status, "New Status: " & Status, 0, 0, PrevDate, Operator_Renamed, 0, 0, 0, DBNull.Value, Code, 0, Val(intCancelFlag), Nothing)
                    End If
                End With
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            IsValid = True

            If Trim(mvarDescription) = "" Then
                'Please enter description for the ibit
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0850") & "|"
                IsValid = False
                Exit Function
            End If

            If mvarType <> 1 And mvarType <> 2 Then
                'Please select ibit type.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0851") & "|"
                IsValid = False
                Exit Function
            End If

            If mvarYear = 0 Then
                'Please enter year.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0838") & "|"
                IsValid = False
                Exit Function
            End If

            If mvarLastNumber = 0 Then
                'Please enter last number.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0852") & "|"
                IsValid = False
                Exit Function
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
    Public Function IsAcNoExisting(ByVal pAcno As Double) As Boolean
        Try
            Dim obj As dIBITDetails
            obj = New dIBITDetails
            obj = New dIBITDetails

            Return obj.IsAcNoExisting(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcNoExisting", g_modName)
        End Try
    End Function

    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnIBITCode As Integer, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Try
            Dim obj As dIBITDetails
            Dim PrevDate As Object
            PrevDate = gWorkingDateOfHO()

            PassReject = False
            obj = New dIBITDetails
            If GetRecord(pnIBITCode) = True Then
                If IsAuthorised = 0 And pntPassReject = TransactionPassRejectEnum.Reject Then
                    'if reject then insert unauthrised record with status = 9; Else update status =1;
                    rsMain.Rows.Add(rsMain)
                    PassReject = obj.InsertUpdateRecord(rsMain)
                    Exit Function
                Else
                    IsAuthorised = 1
                    Supervisor = pnSpr
                    If pntPassReject = TransactionPassRejectEnum.Pass Then
                        Status = 1
                    ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                        Status = 9
                    End If
                End If
                FillRs()
                If obj.InsertUpdateRecord(rsMain) Then
                    PassReject = True
                    Exit Function
                End If
            End If
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    Public Function GetUnAuthorisedList() As DataTable
        Try
            Dim obj As dIBITDetails
            obj = New dIBITDetails
            obj = New dIBITDetails

            Return obj.GetUnAuthorisedList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function
    Public Function GetRecordByAcNo(ByVal pAcno As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim obj As dIBITDetails
            obj = New dIBITDetails
            obj = New dIBITDetails
            rsMain = obj.GetRecordByAcNo(pAcno)
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", g_modName)
        End Try
    End Function
   Public Function CheckCodeExistInIBIT(ByVal pIBITCode As Integer) As Boolean
    Dim obj As dIBITDetails
      obj = New dIBITDetails
       Try
           obj = New dIBITDetails
           If obj.CheckCodeExistInIBIT(pIBITCode) Then
               Return True
           End If
           obj = Nothing
       Catch ex As Exception
           Throw LANVOVEXError(ex, "CheckCodeExistInIBIT", g_modName)
       End Try
   End Function

   Private Function isLastNumberUsed() As Boolean
       Dim obj As dIBITDetails
       obj = New dIBITDetails
       Try
           obj = New dIBITDetails
           If obj.CheckLastNumberAlreadyUsed(Code, LastNumber) Then
               Return True
           End If
           obj = Nothing
       Catch ex As Exception
           Throw LANVOVEXError(ex, "isLastNumberUsed", g_modName)
       End Try
   End Function

   Public Function getNextCode() As Integer
       Dim ObjData As DataCommon
       Try
           ObjData = New DataCommon
           Return ObjData.GetNextAutoNo("ibitdetails", "Code")
       Catch ex As Exception
           Throw LANVOVEXError(ex, "getNextCode", g_modName)
       End Try
   End Function
End Class
