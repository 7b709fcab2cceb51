' Manages one detail line of a mutilated currency entry, held in memory: a denomination with a
' series number and an explanation, linked to a master record through MasterAuto. GetRecord loads
' a row from the dMutilatedCurrencyDetails data layer into the private table rsMain and copies row
' 0 into the properties. InsertUpdateRecord copies the properties back into that row and hands the
' table to the data layer for saving. Because of this, an update needs an earlier GetRecord on the
' same instance, or it has no row to write into. Each method wraps any exception with its own name
' and gModuleName before rethrowing it.
Option Strict On
Option Explicit On
Imports System
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bMutilatedCurrencyDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed with every wrapped exception so errors can be traced to this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMutilatedCurrencyDetails"

    ''' <summary>
    ''' Table from the last GetRecord or insert; only row 0 is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Holds "Record not found" after a failed lookup, or the pipe-terminated messages from
    ''' IsValid.
    ''' </summary>
    Public ErrorStr As String

    Private mvarAutoNo As Integer
    Private mvarMasterAuto As Integer
    Private mvarDenomination As Integer
    Private mvarSeriesNo As String
    Private mvarExplanation As String

    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarAutoNo = value
        End Set
    End Property

    Public Property MasterAuto() As Integer
        Get
            MasterAuto = mvarMasterAuto
        End Get
        Set(ByVal value As Integer)
            mvarMasterAuto = value
        End Set
    End Property


    Public Property Denomination() As Integer
        Get
            Denomination = mvarDenomination
        End Get
        Set(ByVal value As Integer)
            mvarDenomination = value
        End Set
    End Property

    Public Property SeriesNo() As String
        Get
            SeriesNo = mvarSeriesNo
        End Get
        Set(ByVal value As String)
            mvarSeriesNo = value
        End Set
    End Property

    Public Property Explanation() As String
        Get
            Explanation = mvarExplanation
        End Get
        Set(ByVal value As String)
            mvarExplanation = value
        End Set
    End Property

    Private Sub FillProperties()
        'Purpose : Fills the Property Values with the values from the collection
        'Meant for CLASSES ONLY

        Try
            If IsNothing(rsMain) Then Exit Sub
            ' An empty table leaves every property at its previous value.
            If rsMain.Rows.Count = 0 Then Exit Try
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Columns are read by name, so the data layer's table must have Auto, MasterAuto,
    ''' Denomination, SeriesNo and Explanation; a null SeriesNo or Explanation becomes "" through
    ''' DBNull.ToString.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        'Purpose : Fills the Property Values with the values from the specified datarow
        'Meant for Classes ONLY

        Try
            If IsNothing(dr) Then Exit Sub
            AutoNo = CInt(dr("Auto"))
            MasterAuto = CInt(dr("MasterAuto"))
            Denomination = CInt(dr("Denomination"))
            SeriesNo = dr("SeriesNo").ToString
            Explanation = dr("Explanation").ToString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        'Purpose : Fills the fields of the rs with the Property Values

        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Try
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' AutoNo is never written back, so the row keeps whatever key it already has. Blank text goes
    ''' to the database as null and other text is trimmed: " A12 " is stored as "A12", and "   " is
    ''' stored as DBNull.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        'Purpose : Fills the rs fields with the Property values
        Try
            If IsNothing(dr) Then Exit Sub
            dr("MasterAuto") = MasterAuto
            dr("Denomination") = Denomination
            If String.IsNullOrEmpty(SeriesNo) OrElse SeriesNo.Trim = "" Then
                dr("SeriesNo") = DBNull.Value
            Else
                dr("SeriesNo") = SeriesNo.Trim
            End If
            If String.IsNullOrEmpty(Explanation) OrElse Explanation.Trim = "" Then
                dr("Explanation") = DBNull.Value
            Else
                dr("Explanation") = Explanation.Trim
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False with ErrorStr set when no row comes back; the properties then keep their old
    ''' values.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        'Purpose : To get the specified record and fill the properties
        'Output  : True/False. Also fills the properties
        'Meant for CLASSES ONLY
        Dim rsData As dMutilatedCurrencyDetails
        Try
            rsData = New dMutilatedCurrencyDetails
            rsMain = rsData.GetRecord(AutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                GetRecord = False
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's table as it is; the properties and rsMain are left untouched.
    ''' </summary>
    Public Function GetList(ByVal MasterAutoNo As Integer) As DataTable
        Dim rsData As dMutilatedCurrencyDetails
        GetList = Nothing
        Try
            rsData = New dMutilatedCurrencyDetails
            GetList = rsData.GetList(MasterAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        'Purpose : Insert or Update the record based on the updatemode
        'Input   : Updatemode
        'Output  : True/False
        'Meant for TRANSACTIONAL/CLASSES
        Dim rsData As dMutilatedCurrencyDetails

        Try
            rsData = New dMutilatedCurrencyDetails
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the table the data layer returns for key 0, so the new row
                ' below gets that table's columns; the Boolean result is ignored, and ErrorStr may
                ' be set to "Record not found".
                Call GetRecord(0)
                'Add a new row
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Fills only row 0; in update mode without an earlier GetRecord the table is empty, so
            ' nothing is filled.
            Call FillRs()
            InsertUpdateRecord = rsData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Both checks run and their messages accumulate. Example: Denomination 0 with SeriesNo and
    ''' Explanation blank gives "Denomination is required|Please enter SeriesNo or explanation|" and
    ''' False; a Denomination of 100 with only an Explanation passes.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ErrorStr = ""
            If Denomination <= 0 Then
                ErrorStr = ErrorStr & "Denomination is required|"
            End If
            If String.IsNullOrEmpty(SeriesNo) OrElse SeriesNo.Trim.Length = 0 Then
                If String.IsNullOrEmpty(Explanation) OrElse Explanation.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & "Please enter SeriesNo or explanation|"
                End If
            End If
            If ErrorStr.Trim.Length = 0 Then
                IsValid = True
            Else
                IsValid = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
End Class
