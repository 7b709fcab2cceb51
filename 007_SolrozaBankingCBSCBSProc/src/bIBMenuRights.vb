' Holds one user's internet-banking menu-rights record (user, account and rights string) and moves
' it between a DataTable and string properties. GetRecord loads the table through dIBMenuRights
' and copies its first row into the properties, while InsertUpdateRecord writes the properties
' back and passes the table to dIBMenuRights to save. The shared table rsMain links the two
' methods, so an update needs a row already loaded.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bIBMenuRights
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIBMenuRights"

    Private mvarUserId As String
    Private mvarAcNo As String
    Private mvarAccessRights As String

    ''' <summary>
    ''' Starts empty, so FillRs before any load fails on Rows(0).
    ''' </summary>
    Private rsMain As New DataTable

#Region "Class Properties"


    Public Property UserId() As String
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As String)
            mvarUserId = Value
        End Set
    End Property


    Public Property AcNo() As String
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As String)
            mvarAcNo = Value
        End Set
    End Property


    Public Property AccessRights() As String
        Get
            AccessRights = mvarAccessRights
        End Get
        Set(ByVal Value As String)
            mvarAccessRights = Value
        End Set
    End Property



#End Region

#Region "Barcelona Revamp Expansion"

#Region "FillProperties"
    ''' <summary>
    ''' Copies the first row into the properties and turns DBNull into an empty string, so callers
    ''' never see Nothing.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                UserId = IIf(IsDBNull(.Rows(0)("UserId")), "", .Rows(0)("UserId"))
                AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), "", .Rows(0)("AcNo"))
                AccessRights = IIf(IsDBNull(.Rows(0)("AccessRights")), "", .Rows(0)("AccessRights"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
#End Region

#Region "FillRs"
    ''' <summary>
    ''' Mirrors FillProperties: an empty property is stored as DBNull, so empty and null round-trip
    ''' alike.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("UserId") = IIf(UserId = "", DBNull.Value, UserId)
                .Rows(0)("AcNo") = IIf(AcNo = "", DBNull.Value, AcNo)
                .Rows(0)("AccessRights") = IIf(AccessRights = "", DBNull.Value, AccessRights)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
#End Region

#Region "Public Methods"

#Region "GetRecord"
    Public Function GetRecord(ByVal pUserID As String, ByVal pAcno As String) As Boolean
        Const cMethName As String = "GetRecord"
        Dim c As dIBMenuRights
        Try
            c = New dIBMenuRights
            rsMain = c.GetRecord(pUserID, pAcno, Nothing)
            ' Under Option Strict Off, any nonzero count is True. With no rows the function
            ' returns the default False and the properties keep their old values.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethName, g_modName)
        End Try
    End Function
#End Region

#Region "InsertUpdateRecord"
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Const cMethName As String = "InsertUpdateRecord"
        Dim retRS As Boolean
        Try
            Dim clsUser As New dIBMenuRights

            ' For an insert, the table is fetched again by user with an empty account number, so
            ' NewRow has the table's columns to copy.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(mvarUserId, "")
            End If

            ' For an update, no row is added and the loaded row is overwritten.
            If UpdateMode = DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)

            FillRs()  'Populate RS from user entered values
            ' The data layer's result is returned unchanged.
            retRS = clsUser.InsertUpdateRecord(rsMain)

            clsUser = Nothing
            If retRS Then
            End If
            Return retRS

        Catch ex As Exception
            Throw LANVOVEXError(ex, cMethName, g_modName)
        End Try
    End Function
#End Region

#End Region

#End Region
End Class
