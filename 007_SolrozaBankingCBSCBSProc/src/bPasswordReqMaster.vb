' Business object for one password-request master row. GetRecord pulls a DataTable from
' CBSData.dPasswordReqMaster and copies its first row into the properties. Callers then edit the
' properties, and InsertUpdateRecord copies them back into that row and hands the whole table to
' the data layer. The table and current row stay in rsMain and dr between calls, so an update
' depends on an earlier GetRecord having loaded the row. Database nulls and the values 0 or empty
' string are treated as the same thing in both directions.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bPasswordReqMaster
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPasswordReqMaster"

    Private mvarMenuGroup As Short
    Private mvarCode As Integer
    Private mvarSubCode As Integer
    Private mvarFunctionName As String
    Private mvarFunctionOption As String
    Private mvarUserRights As String
    Private mvarTermRights As String


    ''' <summary>
    ''' Holds the table from the last data-layer lookup. It is Nothing until GetRecord runs, and
    ''' InsertUpdateRecord treats Nothing as a reason to insert.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property MenuGroup() As Short
        Get
            MenuGroup = mvarMenuGroup
        End Get
        Set(ByVal pVal As Short)
            mvarMenuGroup = pVal
        End Set
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal pVal As Integer)
            mvarCode = pVal
        End Set
    End Property

    Public Property SubCode() As Integer
        Get
            SubCode = mvarSubCode
        End Get
        Set(ByVal pVal As Integer)
            mvarSubCode = pVal
        End Set
    End Property

    Public Property FunctionName() As String
        Get
            FunctionName = mvarFunctionName
        End Get
        Set(ByVal pVal As String)
            mvarFunctionName = pVal
        End Set
    End Property
    Public Property FunctionOption() As String
        Get
            FunctionOption = mvarFunctionOption
        End Get
        Set(ByVal Value As String)
            mvarFunctionOption = Value
        End Set
    End Property
    Public Property UserRights() As String
        Get
            Return mvarUserRights
        End Get
        Set(ByVal Value As String)
            mvarUserRights = Value
        End Set
    End Property
    Public Property TermRights() As String
        Get
            Return mvarTermRights
        End Get
        Set(ByVal Value As String)
            mvarTermRights = Value
        End Set
    End Property
    Private Sub FillProperties()
        Try
            ' Null columns become 0 or an empty string, so a stored null cannot be told apart from
            ' a stored 0; for example, a null SubCode reads back as 0.
            MenuGroup = CType(IIf(IsDBNull(rsMain.Rows(0)("MenuGroup")), 0, rsMain.Rows(0)("MenuGroup")), Short)
            Code = CType(IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code")), Integer)
            SubCode = CType(IIf(IsDBNull(rsMain.Rows(0)("SubCode")), 0, rsMain.Rows(0)("SubCode")), Integer)
            FunctionName = CType(IIf(IsDBNull(rsMain.Rows(0)("FunctionName")), "", rsMain.Rows(0)("FunctionName")), String)
            FunctionOption = CType(IIf(IsDBNull(rsMain.Rows(0)("FunctionOption")), "", rsMain.Rows(0)("FunctionOption")), String)
            UserRights = CType(IIf(IsDBNull(rsMain.Rows(0)("UserRights")), "", rsMain.Rows(0)("UserRights")), String)
            TermRights = CType(IIf(IsDBNull(rsMain.Rows(0)("TermRights")), "", rsMain.Rows(0)("TermRights")), String)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' Always writes to the first row of rsMain, whether that row came from GetRecord or
            ' was just added by InsertUpdateRecord.
            dr = rsMain.Rows(0)

            ' Mirrors FillProperties: 0 and empty string are written as DBNull, so a MenuGroup of
            ' 0 is saved as null rather than 0.
            dr("MenuGroup") = IIf(MenuGroup = 0, DBNull.Value, MenuGroup)
            dr("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr("SubCode") = IIf(SubCode = 0, DBNull.Value, SubCode)
            dr("FunctionName") = IIf(FunctionName = "", DBNull.Value, FunctionName)
            dr("FunctionOption") = IIf(FunctionOption = "", DBNull.Value, FunctionOption)
            dr("UserRights") = IIf(UserRights = "", DBNull.Value, UserRights)
            dr("TermRights") = IIf(TermRights = "", DBNull.Value, TermRights)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)

        End Try
    End Sub

    'Gets a single record from table
    Public Function GetRecord(ByVal pSubCode As Integer) As Boolean

        Dim objData As CBSData.dPasswordReqMaster
        Try
            objData = New CBSData.dPasswordReqMaster
            rsMain = objData.GetRecord(pSubCode)
            ' With no matching row the function returns its default False and the properties keep
            ' their earlier values, but rsMain is still replaced by the empty table.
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

    'Update if key is preset, Insert otherwise
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As CBSData.dPasswordReqMaster
        Try
            objData = New CBSData.dPasswordReqMaster
            ' An insert, or an update with nothing loaded, first fetches SubCode 0 to get an empty
            ' table with the right columns and then appends a fresh row. This relies on no record
            ' having SubCode 0, because a match would overwrite the properties and FillRs would
            ' fill that row instead.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            Return objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetList(Optional ByVal pMenuId As Object = Nothing) As DataTable
        Dim objData As CBSData.dPasswordReqMaster
        Try
            objData = New CBSData.dPasswordReqMaster
            ' When pMenuId is omitted, the data layer's overload without arguments is called; any
            ' value given is passed through unchanged.
            If IsNothing(pMenuId) = True Then
                Return objData.GetList()
            Else

                Return objData.GetList(pMenuId)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
