' Holds one question record as properties and moves it between them and the first row of a
' DataTable exchanged with a data-layer object. GetRecord loads the table into rsMain and copies
' its first row into the properties. InsertUpdateRecord copies the properties back with FillRs,
' passes the table to the data layer, and reloads the properties after a successful save. Update
' mode depends on a prior GetRecord having left the row in rsMain. GetList simply passes the data
' layer's table through.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions


Public Class bQuestionMaster
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bQuestionMaster"
    'Record Variables
    Private rsMain As DataTable
    ''' <summary>
    ''' Set only when GetRecord finds no row and never cleared, so it may hold a message from an
    ''' earlier call.
    ''' </summary>
    Public strError As String
    Private mvarCode As Integer 'local copy
    Private mvarDescr As String 'local copy
    Private mvarQuesType As Short 'local copy
    Private mvarOpr As Integer 'local copy
    Private mvarspr As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarnature As Short 'local copy
    Private mvarTemplate As String 'local copy
    Private mvarPeriodindays As Short 'local copy
    Private mvarDaysDescr As String 'local copy
    ''' <summary>
    ''' Created in the constructor and shared by GetRecord, InsertUpdateRecord and GetList for all
    ''' database access.
    ''' </summary>
    Private _ObjData As dQuestionMaster
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property
    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal value As String)
            mvarDescr = value
        End Set
    End Property
    Public Property QuesType() As Short
        Get
            QuesType = mvarQuesType
        End Get
        Set(ByVal value As Short)
            mvarQuesType = value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property
    Public Property Spr() As Integer
        Get
            Spr = mvarspr
        End Get
        Set(ByVal value As Integer)
            mvarspr = value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property
    Public Property status() As Short
        Get
            status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property
    Public Property nature() As Short
        Get
            nature = mvarnature
        End Get
        Set(ByVal value As Short)
            mvarnature = value
        End Set
    End Property
    Public Property Template() As String
        Get
            Template = mvarTemplate
        End Get
        Set(ByVal value As String)
            mvarTemplate = value
        End Set
    End Property
    Public Property Periodindays() As Short
        Get
            Periodindays = mvarPeriodindays
        End Get
        Set(ByVal value As Short)
            mvarPeriodindays = value
        End Set
    End Property
    Public Property DaysDescr() As String
        Get
            DaysDescr = mvarDaysDescr
        End Get
        Set(ByVal value As String)
            mvarDaysDescr = value
        End Set
    End Property

    Private ReadOnly Property ObjData() As dQuestionMaster
        Get
            Return _ObjData
        End Get
    End Property
    Public Sub New()
        _ObjData = New CBSData.dQuestionMaster
    End Sub
    ''' <summary>
    ''' Only the first row is read, and nothing changes when rsMain is Nothing. NULL numbers
    ''' become 0 and NULL text becomes an empty string. A value outside the Short range for
    ''' QuesType, Authorised, status, nature or Periodindays raises an overflow that is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        If Not rsMain Is Nothing Then
            With rsMain.Rows(0)
                Try
                    ' After loading, a property cannot show whether its column held NULL or held 0
                    ' or an empty string.
                    Code = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
                    Descr = IIf(IsDBNull(.Item("Descr")), "", .Item("Descr"))
                    QuesType = IIf(IsDBNull(.Item("QuesType")), 0, .Item("QuesType"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    Spr = IIf(IsDBNull(.Item("Spr")), 0, .Item("Spr"))
                    Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                    status = IIf(IsDBNull(.Item("status")), 0, .Item("status"))
                    nature = IIf(IsDBNull(.Item("nature")), 0, .Item("nature"))
                    Template = IIf(IsDBNull(.Item("Template")), "", .Item("Template"))
                    Periodindays = IIf(IsDBNull(.Item("Periodindays")), 0, .Item("Periodindays"))
                    DaysDescr = IIf(IsDBNull(.Item("DaysDescr")), "", .Item("DaysDescr"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' IIf(x = 0, 0, x) always yields x, so Code, QuesType, Opr, Spr, Authorised and
                ' status are written as their own value and never as NULL. For example, a Code of
                ' 0 is saved as 0.
                .Item("Code") = IIf(Code = 0, 0, Code)
                ' Text equal to "" is saved as NULL, and so is Nothing, since it also compares
                ' equal to "". Either way it comes back as "" on the next load.
                .Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                .Item("QuesType") = IIf(QuesType = 0, 0, QuesType)
                .Item("Opr") = IIf(Opr = 0, 0, Opr)
                .Item("Spr") = IIf(Spr = 0, 0, Spr)
                .Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Item("status") = IIf(status = 0, 0, status)
                ' nature and Periodindays follow the other rule. For example, Periodindays = 0
                ' saves NULL, which FillProperties reads back as 0.
                .Item("nature") = IIf(nature = 0, DBNull.Value, nature)
                .Item("Template") = IIf(Template = "", DBNull.Value, Template)
                .Item("Periodindays") = IIf(Periodindays = 0, DBNull.Value, Periodindays)
                .Item("DaysDescr") = IIf(DaysDescr = "", DBNull.Value, DaysDescr)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' A False result with strError set means there is no row for pCode. Exceptions are wrapped
    ''' by LANVOVEXError and rethrown instead of returning False.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try
            ' Replaces rsMain outright, so whatever row was held before is lost even when this
            ' lookup finds nothing.
            rsMain = ObjData.GetRecord(pCode, Nothing)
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
    Public Function InsertUpdateRecord(ByVal UpDateMode As DataUpdateEnum) As Boolean
        Dim bResult As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpDateMode = DataUpdateEnum.Insert Then
                ' Used only to refresh rsMain with the table returned for key 0, and its False
                ' result is ignored. If that table has rows, FillRs fills the first of them
                ' instead of the row appended next. If it is Nothing, Rows.Add throws and the
                ' error is rethrown.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            bResult = ObjData.InsertUpdateRecord(rsMain)
            ' On success the properties are reloaded from Rows(0), picking up any values the data
            ' layer changed there. On False the caller's values stay as they were.
            If bResult = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return bResult
    End Function
    Public Function GetList() As DataTable
        Dim Rslist As DataTable = Nothing
        Try
            ' Pass-through to the data layer, with no effect on rsMain or the properties.
            Rslist = ObjData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return Rslist
    End Function

End Class
