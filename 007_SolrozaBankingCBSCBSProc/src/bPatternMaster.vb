' Business object for one pattern master row, keyed by pattern type and code. GetRecord loads a
' DataTable from CBSData.dPatternMaster into the properties, and InsertUpdateRecord copies the
' properties back into the first row and passes the table to the data layer. rsMain and dr carry
' the loaded table between these calls, and null columns map to 0 or an empty string and back
' again.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bPatternMaster
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPatternMaster"

    Private mvarType As Short
    Private mvarCode As Short
    Private mvarDescription As String

    Private rsMain As DataTable
    Private dr As DataRow

    Public Property PatternType() As Short
        Get
            PatternType = mvarType
        End Get
        Set(ByVal pVal As Short)
            mvarType = pVal
        End Set
    End Property

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal pVal As Short)
            mvarCode = pVal
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal pVal As String)
            mvarDescription = pVal
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' A null Type or Code reads as 0, and a null Description reads as an empty string.
            PatternType = CType(IIf(IsDBNull(rsMain.Rows(0)("Type")), 0, rsMain.Rows(0)("Type")), Short)
            Code = CType(IIf(IsDBNull(rsMain.Rows(0)("Code")), 0, rsMain.Rows(0)("Code")), Short)
            Description = CType(IIf(IsDBNull(rsMain.Rows(0)("Description")), "", rsMain.Rows(0)("Description")), String)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            ' Only Type and Description are written back; Code is not copied, so the row keeps the
            ' Code it was loaded with, or the table's own value for a new row. A PatternType of 0
            ' is saved as null.
            dr("Type") = IIf(PatternType = 0, DBNull.Value, PatternType)
            dr("Description") = IIf(Description = "", DBNull.Value, Description)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)

        End Try
    End Sub

    'Gets a single record from table
    Public Function GetRecord(ByVal ePatternType As PatternTypeEnum, ByVal iPatternCode As Short) As Boolean
        Dim objData As CBSData.dPatternMaster
        Try
            objData = New CBSData.dPatternMaster
            rsMain = objData.GetRecord(ePatternType, iPatternCode)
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
        Dim objData As CBSData.dPatternMaster
        Try
            objData = New CBSData.dPatternMaster
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' An insert looks up code 0 within the current PatternType to get an empty table
                ' of the right shape before adding a new row. This relies on no code-0 record
                ' existing for that type, since FillRs fills the first row.
                GetRecord(PatternType, 0)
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

    Public Function GetList(ByVal ePatternType As PatternTypeEnum) As DataTable
        Dim objData As CBSData.dPatternMaster
        Try
            objData = New CBSData.dPatternMaster
            Dim dtList As DataTable = objData.GetList(ePatternType)
            ' An empty result comes back as Nothing rather than as an empty table, so callers must
            ' test for Nothing before reading rows.
            If dtList.Rows.Count > 0 Then
                GetList = dtList
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
