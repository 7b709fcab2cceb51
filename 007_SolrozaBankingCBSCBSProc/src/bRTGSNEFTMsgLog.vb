' Holds one message-log row as properties, loading and saving it through a private data-access
' object. GetRecord loads a table by key into rsMain and copies its first row into the properties.
' InsertUpdateRecord copies the properties back into that row and passes the table to the data
' object to save. rsMain is the state shared by both paths, so an update needs an earlier
' successful GetRecord.
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports CrystalDecisions.CrystalReports.Engine

Public Class bRTGSNEFTMsgLog
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed with the method name to LANVOVEXError whenever an exception is wrapped and rethrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.dRTGSNEFTMsgLog"

    ''' <summary>
    ''' Only row 0 of this table is ever read or written.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set when GetRecord finds no row; a later success does not clear it.
    ''' </summary>
    Public ErrorStr As String

    Private __objData As New dRTGSNEFTMsgLog
    Private ReadOnly Property objData() As dRTGSNEFTMsgLog
        Get
            Return __objData
        End Get
    End Property

    Dim mvarAuto As Long
	Public Property Auto() As Long
		Get
			Auto = mvarAuto
		End Get
		Set(ByVal value As Long)
			mvarAuto = value
		End Set
	End Property

    Dim mvarTrnDate As Object
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Dim mvarType As Integer
    Public Property Type() As Integer
        Get
            Type = mvarType
        End Get
        Set(ByVal value As Integer)
            mvarType = value
        End Set
    End Property

    Dim mvarsourceType As Integer
    Public Property sourceType() As Integer
        Get
            sourceType = mvarsourceType
        End Get
        Set(ByVal value As Integer)
            mvarsourceType = value
        End Set
    End Property

    Dim mvarMessage As String
    Public Property Message() As String
        Get
            Message = mvarMessage
        End Get
        Set(ByVal value As String)
            mvarMessage = value
        End Set
    End Property

    ''' <summary>
    ''' A DBNull column becomes 0, or "" for Message. Does nothing when rsMain is Nothing, and a
    ''' table with no rows raises a wrapped error.
    ''' </summary>
    Private Sub FillProperties()
        Dim clsRow As DataRow
        If Not rsMain Is Nothing Then
            clsRow = rsMain.Rows(0)
            Try
                Auto = IIf(IsDBNull(clsRow("Auto")), 0, clsRow("Auto"))
                TrnDate = GetDateForDB(clsRow("TrnDate"))
                Type = IIf(IsDBNull(clsRow("Type")), 0, clsRow("Type"))
                sourceType = IIf(IsDBNull(clsRow("sourceType")), 0, clsRow("sourceType"))
                Message = IIf(IsDBNull(clsRow("Message")), "", clsRow("Message"))

            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The reverse of FillProperties: 0 and "" are stored as DBNull, so Type = 0 is saved as null
    ''' and reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim clsRow As DataRow
            clsRow = rsMain.Rows(0)
            clsRow("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
            clsRow("TrnDate") = GetDateForDB(TrnDate)
            clsRow("Type") = IIf(Type = 0, DBNull.Value, Type)
            clsRow("sourceType") = IIf(sourceType = 0, DBNull.Value, sourceType)
            clsRow("Message") = IIf(Message = "", DBNull.Value, Message)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' rsMain is replaced even when the lookup fails, so the result is False with ErrorStr set for
    ''' both Nothing and zero rows.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long) As Boolean
        Try
            rsMain = objData.GetRecord(pAuto)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' On success the properties are reloaded from the saved row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim IsSuccess As Boolean
        Try

            ' In update mode a newly created empty table has no row 0, so FillRs would fail
            ' without an earlier GetRecord.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The return value is ignored. FillRs writes to row 0, so the appended row is
                ' filled only when this reload comes back empty.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FillRs()
            IsSuccess = objData.InsertUpdateRecord(rsMain)

            If IsSuccess = True Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return IsSuccess
    End Function

    ''' <summary>
    ''' The data-layer table is returned unchanged.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim pRs As DataTable = Nothing
        Try
            pRs = objData.GetList()
            Return pRs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
