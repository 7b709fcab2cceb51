' Holds one locker-operation record and moves it between typed properties and a DataTable supplied
' by the dLockerOperation data class. GetRecord loads the table into rsMain and copies its first
' row into the fields through FillProperties. InsertUpdateRecord first runs IsValid, makes sure
' rsMain has a row, writes the fields back with FillRs and hands the whole table to the data
' class. Because rsMain and dr persist between calls, the last GetRecord decides which row an
' update overwrites. GetList, GetOpenLockers and IsLockerOpenForOperation pass straight through to
' the data class, and every failure is rewrapped by LANVOVEXError with this class's module name.
Option Strict Off
Option Explicit On
Imports System.Configuration

Public Class bLockerOperation : Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerOperation"
    ''' <summary>
    ''' Set only when IsValid fails, as a resource message followed by "|"; it is never cleared on
    ''' success, so it can still hold an earlier message.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Must be set before InsertUpdateRecord, because IsValid compares it with the locker account's
    ''' password.
    ''' </summary>
    Public strPassword As String
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double 'LockerAcno
    Private mvarLockerType As String
    Private mvarLockerNumber As Integer
    ''' <summary>
    ''' Typed as Object so that it can hold DBNull when the column is empty, as InTime and OutTime
    ''' can too.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarOperatedBy As String
    Private mvarInTime As Object
    Private mvarOutTime As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    ''' <summary>
    ''' rsMain is the table from the latest GetRecord and dr is the row FillRs writes into; both
    ''' outlive a single call.
    ''' </summary>
    Private rsMain As DataTable, dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property LockerType() As String
        Get
            LockerType = mvarLockerType
        End Get
        Set(ByVal Value As String)
            mvarLockerType = Value
        End Set
    End Property

    Public Property LockerNumber() As Integer
        Get
            LockerNumber = mvarLockerNumber
        End Get
        Set(ByVal Value As Integer)
            mvarLockerNumber = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property OperatedBy() As String
        Get
            OperatedBy = mvarOperatedBy
        End Get
        Set(ByVal Value As String)
            mvarOperatedBy = Value
        End Set
    End Property

    Public Property InTime() As Object
        Get
            InTime = mvarInTime
        End Get
        Set(ByVal Value As Object)
            mvarInTime = Value
        End Set
    End Property

    Public Property OutTime() As Object
        Get
            OutTime = mvarOutTime
        End Get
        Set(ByVal Value As Object)
            mvarOutTime = Value
        End Set
    End Property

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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only row 0, so the caller must have checked for rows, as GetRecord does. Null numeric
    ''' columns become 0, null text becomes "", and the date and time columns keep DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")) = True, 0, rsMain.Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")) = True, 0, rsMain.Rows(0)("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")) = True, 0, rsMain.Rows(0)("Acno"))
            LockerType = IIf(IsDBNull(rsMain.Rows(0)("LockerType")) = True, "", rsMain.Rows(0)("LockerType"))
            LockerNumber = IIf(IsDBNull(rsMain.Rows(0)("LockerNumber")) = True, 0, rsMain.Rows(0)("LockerNumber"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")) = True, DBNull.Value, rsMain.Rows(0)("TrnDate"))
            OperatedBy = IIf(IsDBNull(rsMain.Rows(0)("OperatedBy")) = True, "", rsMain.Rows(0)("OperatedBy"))
            InTime = IIf(IsDBNull(rsMain.Rows(0)("InTime")) = True, DBNull.Value, rsMain.Rows(0)("InTime"))
            OutTime = IIf(IsDBNull(rsMain.Rows(0)("OutTime")) = True, DBNull.Value, rsMain.Rows(0)("OutTime"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")) = True, 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")) = True, 0, rsMain.Rows(0)("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")) = True, 0, rsMain.Rows(0)("Authorised"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties. Here 0 and "" turn back into DBNull, so a real zero or empty string
    ''' cannot be saved. A date field is written only when IsDate accepts it, so a TrnDate of "abc"
    ''' is stored as DBNull. The method always targets row 0 and repoints dr at it.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr!Auto = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            dr!BranchCode = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr!Acno = IIf(Acno = 0, DBNull.Value, Acno)
            dr!LockerType = IIf(LockerType = "", DBNull.Value, LockerType)
            dr!LockerNumber = IIf(LockerNumber = 0, DBNull.Value, LockerNumber)
            dr!TrnDate = IIf(IsDate(TrnDate), TrnDate, System.DBNull.Value)
            dr!OperatedBy = IIf(OperatedBy = "", DBNull.Value, OperatedBy)
            dr!InTime = IIf(IsDate(InTime), InTime, System.DBNull.Value)
            dr!OutTime = IIf(IsDate(OutTime), OutTime, System.DBNull.Value)
            dr!Operator = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr!Supervisor = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr!Authorised = IIf(Authorised = 0, DBNull.Value, Authorised)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain even when nothing matches. In that case the result stays at its default
    ''' False and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Integer) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerOperation
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerOperation
            rsMain = objData.GetRecord(pAuto, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False without touching the data layer when IsValid fails, leaving the reason in
    ''' ErrorStr.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerOperation
        Dim bRetVal As Boolean = False

        If IsValid() = False Then Exit Function
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerOperation
            ' On Insert, or when no table has been loaded, GetRecord(0) fetches a table to get its
            ' columns and a new row is added to it. In Update mode the row loaded by an earlier
            ' GetRecord(pAuto) is overwritten in place, so that call has to come first.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The data class receives the whole table and its Boolean result is returned
            ' unchanged.
            bRetVal = objData.InsertUpdateRecord(rsMain)
            If bRetVal = True Then

            End If
            InsertUpdateRecord = bRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's table for the branch and locker account unchanged.
    ''' </summary>
    Public Function GetList(ByRef pBranchCode As Integer, ByRef pAcNo As Double) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerOperation
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerOperation
            GetList = objData.GetList(pBranchCode, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the open lockers for the branch exactly as the data class reports them.
    ''' </summary>
    Public Function GetOpenLockers(ByRef pBranchCode As Integer) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerOperation
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerOperation
            GetOpenLockers = objData.GetOpenLockers(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpenLockers", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates against the locker account numbered by Acno. A missing account returns False with
    ''' message Msg1043, and a password mismatch returns False with Msg1068. The function reaches
    ''' True only at SkipPwdCheck.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objAcno As bLockerAccount
        Try
            objAcno = New bLockerAccount
            ' bLockerAccount.GetRecord both tests that the account exists and loads its Password
            ' for the comparison below.
            If objAcno.GetRecord(Acno) = False Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1043") + "|" 'LockerAcnos
                Exit Function
            End If

            ' Appending "" turns a missing BankShortName setting into an empty string before
            ' ToUpper. When the upper-cased setting equals this one short name, the password check
            ' is skipped entirely.
            If (System.Configuration.ConfigurationManager.AppSettings.Item("BankShortName") + "").ToUpper = "ZALDEVIA" Then GoTo SkipPwdCheck

            ' The comparison ignores case and surrounding spaces, so " abc" matches "ABC".
            If Trim(UCase(objAcno.Password)) <> Trim(UCase(strPassword)) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1068") + "|" 'LockerAcnos
                Exit Function
            End If

SkipPwdCheck:
            IsValid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objAcno = Nothing
        End Try
    End Function

    ''' <summary>
    ''' coutInTime is passed by reference so the data class's value reaches the caller along with
    ''' the Boolean result.
    ''' </summary>
    Public Function IsLockerOpenForOperation(ByVal pAcNo As Double, ByVal pBranchId As Integer, ByRef coutInTime As Object) As Boolean
        Dim objLockerOperation As Solroza.Banking.CBS.CBSData.dLockerOperation

        Try
            objLockerOperation = New Solroza.Banking.CBS.CBSData.dLockerOperation
            IsLockerOpenForOperation = objLockerOperation.IsLockerOpenForOperation(pAcNo, pBranchId, coutInTime)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLockerOpenForOperation", g_modName)
        Finally
            objLockerOperation = Nothing
        End Try
    End Function


End Class
