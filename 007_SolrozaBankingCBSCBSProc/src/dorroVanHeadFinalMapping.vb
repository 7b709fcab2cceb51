' Business wrapper for one row that maps a GL account number to a final group code, a subgroup
' code and a status. The values are kept in properties and moved to and from a DataTable supplied
' by a single CBSData.dGLHeadFinalMapping object that lives as long as the instance. GetRecord
' loads rsMain and fills the properties; InsertUpdateRecord writes them back through FillRs and
' saves, so an update needs GetRecord first. GetList and ExecuteDelQuery pass straight through to
' the same data object.
Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dorroVanHeadFinalMapping
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.dorroVanHeadFinalMapping"
    Private rsMain As Data.DataTable
    Public ErrorStr As String
    ''' <summary>
    ''' Created once per instance and reused by every call.
    ''' </summary>
    Private mvarObjData As New CBSData.dGLHeadFinalMapping
    Private ReadOnly Property objData() As CBSData.dGLHeadFinalMapping
        Get
            objData = mvarObjData
        End Get
    End Property

    Private mvarAcno As Double
    Public Property GLAcNo() As Double
        Get
            GLAcNo = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Private mvarFinalGroupCode As Integer
    Public Property FinalGroupCode() As Integer
        Get
            FinalGroupCode = mvarFinalGroupCode
        End Get
        Set(ByVal value As Integer)
            mvarFinalGroupCode = value
        End Set
    End Property

    Private mvarSubGroupCode As Integer
    Public Property SubGroupCode() As Integer
        Get
            SubGroupCode = mvarSubGroupCode
        End Get
        Set(ByVal value As Integer)
            mvarSubGroupCode = value
        End Set
    End Property

    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property


    Private Sub FillProperties()
        ' Only a missing table is checked. GetRecord calls this only after confirming at least one
        ' row, and InsertUpdateRecord only after a successful save.
        If rsMain Is Nothing Then Exit Sub
        With rsMain.Rows(0)
            Try
                ' DBNull in any of the four columns loads as 0.
                GLAcNo = CDbl(IIf(IsDBNull(.Item("GLAcno")), 0, .Item("GLAcno")))
                FinalGroupCode = CInt(IIf(IsDBNull(.Item("FinalGroupCode")), 0, .Item("FinalGroupCode")))
                SubGroupCode = CInt(IIf(IsDBNull(.Item("SubGroupCode")), 0, .Item("SubGroupCode")))
                Status = CShort(IIf(IsDBNull(.Item("Status")), 0, .Item("Status")))
            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End With
    End Sub

    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' For these numeric properties, comparing with Nothing means comparing with 0, so
                ' any zero is stored as DBNull. Together with FillProperties this makes 0 and null
                ' interchangeable; for example, SubGroupCode 0 is saved as null and reloads as 0.
                .Item("GLAcno") = IIf(GLAcNo = Nothing, DBNull.Value, GLAcNo)
                .Item("FinalGroupCode") = IIf(FinalGroupCode = Nothing, DBNull.Value, FinalGroupCode)
                .Item("SubGroupCode") = IIf(SubGroupCode = Nothing, DBNull.Value, SubGroupCode)
                .Item("Status") = IIf(Status = Nothing, DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAcno As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pAcno)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim Result As Boolean
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' rsMain becomes the data object's result for key 0, and the new row is created
                ' from that table.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
                ' Setting Status to 0 means FillRs stores a null Status for every inserted row.
                Status = 0
            End If
            FillRs()
            Result = objData.InsertUpdateRecord(rsMain)
            ' Properties are refreshed only when the save reports success.
            If Result = True Then FillProperties()
            Return Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim ResultData As DataTable = Nothing
        Try
            ResultData = objData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return ResultData
    End Function

    ''' <summary>
    ''' Hands the three codes to the data object and returns its integer result.
    ''' </summary>
    Public Function ExecuteDelQuery(ByVal pFinalGroupCode As Integer,
                                    ByVal pSubGroupCode As Integer,
                                    ByVal pGroupID As Integer) As Integer
        Try
            Return objData.ExecuteDelQuery(pFinalGroupCode,
                                           pSubGroupCode,
                                           pGroupID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteDelQuery", gModuleName)
        End Try
    End Function

End Class
