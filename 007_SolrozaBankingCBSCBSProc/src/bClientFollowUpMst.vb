' Holds one client follow-up record as properties and moves it to and from a single-row DataTable
' from the CBSData.dClientFollowUpMst data layer. GetRecord loads the table into rsMain and copies
' row 0 into the properties. InsertUpdateRecord copies the properties back into row 0, hands the
' table to the data layer and, on success, reloads the properties from that row. rsMain is the
' state shared by these calls, so an update works on whichever row the last load or insert left
' there. On every numeric column, zero and DBNull stand for each other.
Option Explicit On

Public Class bClientFollowUpMst
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClientFollowUpMst"
    ''' <summary>
    ''' Table from the last GetRecord or insert; only row 0 is read or written, and it stays here
    ''' between calls.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to the Trn0551 business message when GetRecord finds no row; nothing in this class
    ''' clears it on success.
    ''' </summary>
    Public strError As String

    Private mvarAuto As Integer
    Private mvarQueryAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarCustomerNo As Integer
    Private mvarFollowUpRemarks As String
    Private mvarFollowupBy As Integer
    Private mvarFollowupDate As Object
    Private _ObjData As New CBSData.dClientFollowUpMst
    Public Property Auto() As Int32
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Public Property QueryAuto() As Int32
        Get
            Return mvarQueryAuto
        End Get
        Set(ByVal Value As Int32)
            mvarQueryAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Int32
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Public Property CustomerNo() As Int32
        Get
            Return mvarCustomerNo
        End Get
        Set(ByVal Value As Int32)
            mvarCustomerNo = Value
        End Set
    End Property
    Public Property FollowUpRemarks() As String
        Get
            Return mvarFollowUpRemarks
        End Get
        Set(ByVal Value As String)
            mvarFollowUpRemarks = Value
        End Set
    End Property
    Public Property FollowupBy() As Int32
        Get
            Return mvarFollowupBy
        End Get
        Set(ByVal Value As Int32)
            mvarFollowupBy = Value
        End Set
    End Property
    Public Property FollowupDate() As Object
        Get
            Return mvarFollowupDate
        End Get
        Set(ByVal Value As Object)
            mvarFollowupDate = Value
        End Set
    End Property
    Private ReadOnly Property ObjData() As CBSData.dClientFollowUpMst
        Get
            Return _ObjData
        End Get
    End Property
    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0 or an empty string; with rsMain
    ''' Nothing every property keeps its value. Callers reach it only once a row is known to exist.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    QueryAuto = IIf(IsDBNull(.Item("QueryAuto")), 0, .Item("QueryAuto"))
                    BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                    AcNo = IIf(IsDBNull(.Item("AcNo")), 0, .Item("AcNo"))
                    CustomerNo = IIf(IsDBNull(.Item("CustomerNo")), 0, .Item("CustomerNo"))
                    FollowUpRemarks = IIf(IsDBNull(.Item("FollowUpRemarks")), "", .Item("FollowUpRemarks"))
                    FollowupDate = GetDateForDB(.Item("FollowupDate"))
                    FollowupBy = IIf(IsDBNull(.Item("FollowupBy")), 0, .Item("FollowupBy"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties: a numeric property of 0 is written as DBNull, so BranchCode 0 is
    ''' saved as null and 12 as 12. Remarks are written as given, so an empty string stays empty
    ''' rather than null. Row 0 must already exist.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Item("QueryAuto") = IIf(QueryAuto = 0, DBNull.Value, QueryAuto)
                .Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Item("CustomerNo") = IIf(CustomerNo = 0, DBNull.Value, CustomerNo)
                .Item("FollowUpRemarks") = IIf(FollowUpRemarks = "", "", FollowUpRemarks)
                .Item("FollowupDate") = GetDateForDB(FollowupDate)
                .Item("FollowupBy") = IIf(FollowupBy = 0, DBNull.Value, FollowupBy)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = ObjData.GetRecord(pAuto, Nothing)
            ' No table or no row: strError gets Trn0551 and False is returned, leaving the
            ' properties from any earlier record unchanged, though rsMain already holds what was
            ' just returned.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpDateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            ' A fresh table has no row 0, so update mode depends on an earlier GetRecord having
            ' loaded one.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpDateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The result is ignored and strError may be set here; the call replaces rsMain
                ' with the data layer's table for key 0, and a new empty row is added to it for
                ' FillRs to fill.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' Errors from the data layer are rethrown wrapped by LANVOVEXError. A False result leaves
            ' the properties as the caller set them.
            InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)
            ' Reload from the row given to the data layer, so the properties show whatever it left
            ' there after saving.
            If InsertUpdateRecord Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            GetList = ObjData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
