' Holds one stored signature and photo record: account, customer, signatory, user, image bytes,
' and operator and authorisation details. The record moves between these properties and a
' DataTable supplied by dOldSignPhoto. GetRecord loads rsMain by AutoNo and copies its first row
' into the backing fields. InsertUpdateRecord writes the fields back into that row with FillRs and
' passes the table to the data object to persist. The four GetList methods skip rsMain and return
' the data layer's tables directly, and every exception is rethrown through LANVOVEXError with the
' method name and gModuleName.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Public Class bOldSignPhoto
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bOldSignPhoto"
    Private rsMain As DataTable
    ''' <summary>
    ''' Set by GetRecord to the Trn0551 transaction message when no row is found; only that path
    ''' assigns it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' One data-access object is created with the instance and reused by every call through
    ''' objData.
    ''' </summary>
    Private mobjData As New dOldSignPhoto
    Private ReadOnly Property objData() As dOldSignPhoto
        Get
            Return mobjData
        End Get
    End Property
    Private mvarAutoNo As Int32
    Public Property AutoNo() As Int32
        Get
            Return mvarAutoNo
        End Get
        Set(ByVal Value As Int32)
            mvarAutoNo = Value
        End Set
    End Property
    Private mvarBranchCode As Int32
    Public Property BranchCode() As Int32
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarCustNo As Int32
    Public Property CustNo() As Int32
        Get
            Return mvarCustNo
        End Get
        Set(ByVal Value As Int32)
            mvarCustNo = Value
        End Set
    End Property
    Private mvarAcNo As Int64
    Public Property AcNo() As Int64
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Int64)
            mvarAcNo = Value
        End Set
    End Property
    Private mvarSignatoriesNo As Int32
    Public Property SignatoriesNo() As Int32
        Get
            Return mvarSignatoriesNo
        End Get
        Set(ByVal Value As Int32)
            mvarSignatoriesNo = Value
        End Set
    End Property
    Private mvarUserID As Int32
    Public Property UserID() As Int32
        Get
            Return mvarUserID
        End Get
        Set(ByVal Value As Int32)
            mvarUserID = Value
        End Set
    End Property
    Private mvarName As String
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    ''' <summary>
    ''' Sign and Photo hold raw bytes; Nothing stands for a DBNull column in both directions.
    ''' </summary>
    Private mvarSign() As Byte
    Public Property Sign() As Byte()
        Get
            Return mvarSign
        End Get
        Set(ByVal Value As Byte())
            mvarSign = Value
        End Set
    End Property
    Private mvarPhoto() As Byte
    Public Property Photo() As Byte()
        Get
            Return mvarPhoto
        End Get
        Set(ByVal Value As Byte())
            mvarPhoto = Value
        End Set
    End Property
    Private mvarOperator As Int32
    Public Property OperatorID() As Int32
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property
    Private mvarSupervisor As Int32
    Public Property Supervisor() As Int32
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property
    Private mvarNodeID As Int32
    Public Property NodeID() As Int32
        Get
            Return mvarNodeID
        End Get
        Set(ByVal Value As Int32)
            mvarNodeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object so that a missing date can be held; conversion to and from the database form
    ''' is left to GetDateFromDB and GetDateForDB.
    ''' </summary>
    Private mvarAuthorisedDateTime As Object
    Public Property AuthorisedDateTime() As Object
        Get
            Return mvarAuthorisedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisedDateTime = Value
        End Set
    End Property
    Private mvarEntryTime As Object
    Public Property EntryTime() As Object
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Private mvarAuthoNode As Int32
    Public Property AuthoNode() As Int32
        Get
            Return mvarAuthoNode
        End Get
        Set(ByVal Value As Int32)
            mvarAuthoNode = Value
        End Set
    End Property
    Private mvarEmpCode As String
    Public Property EmpCode() As String
        Get
            Return mvarEmpCode
        End Get
        Set(ByVal Value As String)
            mvarEmpCode = Value
        End Set
    End Property

    ''' <summary>
    ''' With no table or no rows this returns early and the fields keep their current values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If (IsNothing(dr)) Then Exit Sub
            ' AutoNo and BranchCode have no null check, so a DBNull there makes CInt throw and the
            ' error is rethrown through LANVOVEXError. The other numeric columns map DBNull to 0.
            mvarAutoNo = CInt(dr.Item("AutoNo"))
            mvarBranchCode = CInt(dr.Item("BranchCode"))
            If dr.IsNull("CustNo") Then mvarCustNo = 0 Else mvarCustNo = CInt(dr.Item("CustNo"))
            If dr.IsNull("AcNo") Then mvarAcNo = 0 Else mvarAcNo = CLng(dr.Item("AcNo"))
            If dr.IsNull("SignatoriesNo") Then mvarSignatoriesNo = 0 Else mvarSignatoriesNo = CInt(dr.Item("SignatoriesNo"))
            If dr.IsNull("UserID") Then mvarUserID = 0 Else mvarUserID = CInt(dr.Item("UserID"))
            ' Name is read with ToString, so a DBNull value becomes an empty string rather than an
            ' error.
            mvarName = dr.Item("Name").ToString
            If dr.IsNull("Sign") Then mvarSign = Nothing Else mvarSign = CType(dr.Item("Sign"), Byte())
            If dr.IsNull("Photo") Then mvarPhoto = Nothing Else mvarPhoto = CType(dr.Item("Photo"), Byte())
            If dr.IsNull("Operator") Then mvarOperator = 0 Else mvarOperator = CInt(dr.Item("Operator"))
            If dr.IsNull("Supervisor") Then mvarSupervisor = 0 Else mvarSupervisor = CInt(dr.Item("Supervisor"))
            If dr.IsNull("NodeID") Then mvarNodeID = 0 Else mvarNodeID = CInt(dr.Item("NodeID"))
            mvarAuthorisedDateTime = GetDateFromDB(dr.Item("AuthorisedDateTime"))
            mvarEntryTime = GetDateFromDB(dr.Item("EntryTime"))
            If dr.IsNull("AuthoNode") Then mvarAuthoNode = 0 Else mvarAuthoNode = CInt(dr.Item("AuthoNode"))
            If dr.IsNull("EmpCode") Then mvarEmpCode = "" Else mvarEmpCode = dr.Item("EmpCode").ToString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Like the loader, this does nothing when the table is missing or empty, so nothing is written
    ''' in that case.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of FillProperties(DataRow). AutoNo is never written, so the row keeps the key it
    ''' was loaded or created with.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If (IsNothing(dr)) Then Exit Sub
            dr.Item("BranchCode") = mvarBranchCode
            ' Zero or negative numbers are stored as DBNull; e.g. CustNo -3 or 0 writes DBNull,
            ' which FillProperties reads back as 0.
            If mvarCustNo <= 0 Then dr.Item("CustNo") = DBNull.Value Else dr.Item("CustNo") = mvarCustNo
            If mvarAcNo <= 0 Then dr.Item("AcNo") = DBNull.Value Else dr.Item("AcNo") = mvarAcNo
            If mvarSignatoriesNo <= 0 Then dr.Item("SignatoriesNo") = DBNull.Value Else dr.Item("SignatoriesNo") = mvarSignatoriesNo
            If mvarUserID <= 0 Then dr.Item("UserID") = DBNull.Value Else dr.Item("UserID") = mvarUserID
            ' A Name that is Nothing, empty or only spaces is stored as DBNull; otherwise it is
            ' stored untrimmed, unlike EmpCode below.
            If String.IsNullOrEmpty(mvarName) OrElse mvarName.Trim.Length = 0 Then dr.Item("Name") = DBNull.Value Else dr.Item("Name") = mvarName
            If IsNothing(mvarSign) Then dr.Item("Sign") = DBNull.Value Else dr.Item("Sign") = mvarSign
            If IsNothing(mvarPhoto) Then dr.Item("Photo") = DBNull.Value Else dr.Item("Photo") = mvarPhoto
            If mvarOperator <= 0 Then dr.Item("Operator") = DBNull.Value Else dr.Item("Operator") = mvarOperator
            If mvarSupervisor <= 0 Then dr.Item("Supervisor") = DBNull.Value Else dr.Item("Supervisor") = mvarSupervisor
            If mvarNodeID <= 0 Then dr.Item("NodeID") = DBNull.Value Else dr.Item("NodeID") = mvarNodeID
            ' Both dates pass through GetDateForDB, the reverse of the GetDateFromDB step used
            ' when loading.
            dr.Item("AuthorisedDateTime") = GetDateForDB(mvarAuthorisedDateTime)
            dr.Item("EntryTime") = GetDateForDB(mvarEntryTime)
            If mvarAuthoNode <= 0 Then dr.Item("AuthoNode") = DBNull.Value Else dr.Item("AuthoNode") = mvarAuthoNode
            ' EmpCode is trimmed before storing, and a blank or Nothing value becomes DBNull,
            ' which reads back as an empty string.
            If IsNothing(mvarEmpCode) OrElse mvarEmpCode.Trim.Length = 0 Then dr.Item("EmpCode") = DBNull.Value Else dr.Item("EmpCode") = mvarEmpCode.Trim
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise it sets ErrorStr
    ''' and returns False, leaving the fields unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        GetRecord = False
        Try
            rsMain = objData.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Update mode expects an earlier successful GetRecord so that row 0 of rsMain is the record to
    ''' save. A freshly created empty table makes FillRs do nothing.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then rsMain = New DataTable
            ' Insert mode reloads rsMain through GetRecord(0) to get the data layer's table and
            ' appends a blank row; FillRs then fills row 0 of the table.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' The success flag is passed straight through from the data layer.
            Return objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through query: it does not touch rsMain or the properties and returns the table exactly
    ''' as the data layer produces it.
    ''' </summary>
    Public Function GetListByCustNo(ByVal pCustNo As Integer) As DataTable
        Dim RetTable As DataTable = Nothing
        Try
            RetTable = objData.GetListByCustNo(pCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName)
        End Try
        Return RetTable
    End Function

    ''' <summary>
    ''' Same pass-through pattern, filtered by account number and signatory number.
    ''' </summary>
    Public Function GetListByAcNoSignNo(ByVal pAcNo As Long, ByVal pSignatoryNo As Integer) As DataTable
        Dim RetTable As DataTable = Nothing
        Try
            RetTable = objData.GetListByAcNoSignNo(pAcNo, pSignatoryNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNoSignNo", gModuleName)
        End Try
        Return RetTable
    End Function
    ''' <summary>
    ''' Same pass-through pattern, filtered by user ID.
    ''' </summary>
    Public Function GetListByUserID(ByVal pUserID As Integer) As DataTable
        Dim RetTable As DataTable = Nothing
        Try
            RetTable = objData.GetListByUserID(pUserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByUserID", gModuleName)
        End Try
        Return RetTable
    End Function

    ''' <summary>
    ''' Same pass-through pattern, filtered by account number and employee code; the code is passed
    ''' on untrimmed.
    ''' </summary>
    Public Function GetListByAcNoEmpCode(ByVal pAcNo As Long, ByVal pEmpCode As String) As DataTable
        Dim RetTable As DataTable = Nothing
        Try
            RetTable = objData.GetListByAcNoEmpCode(pAcNo, pEmpCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcNoEmpCode", gModuleName)
        End Try
        Return RetTable
    End Function
End Class
