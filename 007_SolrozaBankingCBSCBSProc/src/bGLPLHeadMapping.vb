' Loads, edits and saves one GL/PL head mapping record (account number, head code, status) through
' the dGLPLHeadMapping data class. GetRecord pulls a DataTable into rsMain and copies its first
' row into the properties. InsertUpdateRecord writes the properties back into that same row and
' hands the table to the data class. The table in rsMain is the state shared between calls, so an
' update needs a successful GetRecord first. Database nulls and zero values are treated as the
' same thing in both directions.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bGLPLHeadMapping
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bGLPLHeadMapping)

    Private rsMain As DataTable     'Store field values of a particular record
    Public ErrorStr As String       'Last error message

    Private __objData As New dGLPLHeadMapping
    Private ReadOnly Property objData() As dGLPLHeadMapping
        Get
            Return __objData
        End Get
    End Property

    'Property Variables:
    Private mvarAcno As Double
    Private mvarHeadCode As Short
    Private mvarStatus As Short

    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property HeadCode() As Short
        Get
            Return mvarHeadCode
        End Get
        Set(value As Short)
            mvarHeadCode = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(value As Short)
            mvarStatus = value
        End Set
    End Property

    'Read data from backend and populate object properties
#Region "Fill Properties"
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. It returns quietly when rsMain is Nothing, but
    ''' it needs at least one row to read.
    ''' </summary>
    Private Sub FillProperties()
        If (rsMain Is Nothing) Then
            Exit Sub
        End If
        Dim dr As DataRow = rsMain.Rows(0)

        Try
            ' A null column becomes 0, so for example a row with Status null gives Status = 0.
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))

            HeadCode = IIf(IsDBNull(dr("HeadCode")), 0, dr("HeadCode"))

            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
#End Region

    'Store object properties to record set object
#Region "Fill rsMain"
    ''' <summary>
    ''' This is the reverse of FillProperties. Any property equal to 0 is stored as DBNull, so a
    ''' Status of 0 saves as null and reloads as 0.
    ''' </summary>
    Private Sub FillRs()

        Try
            Dim dr As DataRow = rsMain.Rows(0)

            dr("Acno") = IIf(Acno = 0, DBNull.Value, CObj(Acno))

            dr("HeadCode") = IIf(HeadCode = 0, DBNull.Value, CObj(HeadCode))

            dr("Status") = IIf(Status = 0, DBNull.Value, CObj(Status))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns False and sets ErrorStr from resource Trn0551 when the data class gives back no
    ''' table or an empty one. In that case the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(pAcno As Integer) As Boolean

        Try

            rsMain = objData.GetRecord(pAcno)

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
    ''' In update mode this saves the row already held in rsMain. If rsMain was never loaded, a
    ''' fresh empty table is used, and FillRs then fails on Rows(0), with the error rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(UpdateMode As DataUpdateEnum) As Boolean
        Dim bRetValue As Boolean
        Try

            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain with key 0 and appends a new row. Because FillRs writes only to
                ' Rows(0), the new row is the one filled only when this reload returns no rows.
                ' The False result and ErrorStr set by GetRecord are ignored here.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
                ' Forces Status to 0, which FillRs stores as null on every insert.
                Status = 0
            End If
            FillRs()
            bRetValue = objData.InsertUpdateRecord(rsMain)
            ' After a successful save, re-reads row 0 so the properties match the table that was
            ' saved.
            If bRetValue Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return bRetValue
    End Function

    ''' <summary>
    ''' Returns the data class's table unchanged and does not touch rsMain or the properties.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim rsData As DataTable = Nothing
        Try
            rsData = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsData
    End Function
End Class
