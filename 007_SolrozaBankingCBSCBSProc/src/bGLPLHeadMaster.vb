' Loads, validates and saves one GL/PL head master record (code, description, schedule,
' liability/asset flag and GL/PL type) through the dGLPLHeadMaster data class. GetRecord loads a
' DataTable into rsMain and copies its first row into the properties. InsertUpdateRecord copies
' the properties back into that row and passes the table to the data class, and the properties are
' refreshed from it after a successful save. IsValid checks only the description, the schedule and
' the GL/PL type, and InsertUpdateRecord does not call it, so callers must run it before saving.
' Empty strings and zeros are stored as database nulls, and nulls read back as "" or 0.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bGLPLHeadMaster
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." & NameOf(bGLPLHeadMaster)

    Private rsMain As DataTable     'Store field values of a particular record
    Public ErrorStr As String       'Last error message

    Private __objData As New dGLPLHeadMaster
    Private ReadOnly Property objData() As dGLPLHeadMaster
        Get
            Return __objData
        End Get
    End Property

    'Property Variables:
    Private mvarCode As Integer
    Private mvarDescr As String
    Private mvarSchedule As String
    Private mvarLiabAsset As Short
    Private mvarGLPL As Short

    Public Property Code() As Integer
        Get
            Return mvarCode
        End Get
        Set(value As Integer)
            mvarCode = value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Return mvarDescr
        End Get
        Set(value As String)
            mvarDescr = value
        End Set
    End Property

    Public Property Schedule() As String
        Get
            Return mvarSchedule
        End Get
        Set(value As String)
            mvarSchedule = value
        End Set
    End Property

    Public Property LiabAsset() As Short
        Get
            Return mvarLiabAsset
        End Get
        Set(value As Short)
            mvarLiabAsset = value
        End Set
    End Property

    Public Property GLPL() As Short
        Get
            Return mvarGLPL
        End Get
        Set(value As Short)
            mvarGLPL = value
        End Set
    End Property

    'Read data from backend and populate object properties
#Region "Fill Properties"
    ''' <summary>
    ''' Needs rsMain to hold at least one row. When rsMain is Nothing it leaves the properties
    ''' untouched.
    ''' </summary>
    Private Sub FillProperties()
        If (rsMain Is Nothing) Then
            Exit Sub
        End If
        Dim dr As DataRow = rsMain.Rows(0)

        Try
            Code = IIf(IsDBNull(dr("Code")), 0, dr("Code"))

            ' A null Descr or Schedule becomes an empty string rather than Nothing, so the string
            ' checks in IsValid still work after a load.
            Descr = IIf(IsDBNull(dr("Descr")), "", dr("Descr"))

            Schedule = IIf(IsDBNull(dr("Schedule")), "", dr("Schedule"))

            LiabAsset = IIf(IsDBNull(dr("LiabAsset")), 0, dr("LiabAsset"))

            GLPL = IIf(IsDBNull(dr("GLPL")), 0, dr("GLPL"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
#End Region

    'Store object properties to record set object
#Region "Fill rsMain"
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain. Zero numbers and empty strings become DBNull.
    ''' </summary>
    Private Sub FillRs()

        Try
            Dim dr As DataRow = rsMain.Rows(0)

            dr("Code") = IIf(Code = 0, DBNull.Value, CObj(Code))

            ' In VB, Nothing = "" is True, so a Descr that was never set is also saved as null.
            dr("Descr") = IIf(Descr = "", DBNull.Value, CObj(Descr))

            dr("Schedule") = IIf(Schedule = "", DBNull.Value, CObj(Schedule))

            dr("LiabAsset") = IIf(LiabAsset = 0, DBNull.Value, CObj(LiabAsset))

            dr("GLPL") = IIf(GLPL = 0, DBNull.Value, CObj(GLPL))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns False and sets ErrorStr to message Trn0551 when nothing is found. The properties
    ''' keep whatever values they had before.
    ''' </summary>
    Public Function GetRecord(pCode As Integer) As Boolean

        Try

            rsMain = objData.GetRecord(pCode)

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
    ''' An update needs rsMain to have been loaded by GetRecord, because otherwise the empty new
    ''' table has no Rows(0) and FillRs throws. On insert, the values the caller has set, including
    ''' Code, are written into the new row.
    ''' </summary>
    Public Function InsertUpdateRecord(UpdateMode As DataUpdateEnum) As Boolean
        Dim bRetValue As Boolean
        Try

            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads with key 0 and appends a row. The appended row is the one FillRs fills
                ' only when this reload returns no rows. The False result of GetRecord is ignored.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            bRetValue = objData.InsertUpdateRecord(rsMain)
            If bRetValue Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return bRetValue
    End Function

    ''' <summary>
    ''' Passes the data class's list straight through and leaves rsMain as it was.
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

    ''' <summary>
    ''' Each failed check overwrites ErrorStr, so only the last failure is reported. For example, a
    ''' blank Descr together with GLPL = 0 yields "GLPL Type  is required". LiabAsset and Code are
    ''' not checked.
    ''' </summary>
    Public Function IsValid() As Boolean

        Dim bRetValue As Boolean = False

        Try

            ErrorStr = ""

            If IsNothing(Descr) OrElse Descr.Trim().Length = 0 Then
                ErrorStr = "Descr is required"
            End If

            If IsNothing(Schedule) OrElse Schedule.Trim().Length = 0 Then
                ErrorStr = "Schedule  is required"
            End If

            ' GLPL is a Short value, so IsNothing is always False here and only the zero test
            ' decides.
            If IsNothing(GLPL) OrElse GLPL = 0 Then
                ErrorStr = "GLPL Type  is required"
            End If

            ' ErrorStr was reset to "" at the start, so an empty message here means every check
            ' passed.
            If ErrorStr.Trim().Length = 0 Then
                bRetValue = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try

        Return bRetValue
    End Function


End Class
