' Loads one branch scroll row (branch code, sub-head ID, scroll alpha and scroll number) through
' dOLTASBranchScroll into rsMain and copies it into the properties. It can also write the
' properties back into that table so they can be saved. GetRecord fills rsMain and then the
' properties. InsertUpdateRecord moves the properties into the row with FillRs and hands the whole
' table to the data layer. rsMain is the state the calls share, so a load normally comes before an
' update.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Public Class bOLTASBranchScroll
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOLTASBranchScroll"
    Dim mvarBranchCode As Int32
    Dim mvarSubHeadID As Short
    Dim mvarScrollAlpha As String
    Dim mvarScrollNo As Int32
    ''' <summary>
    ''' Table from the last GetRecord call; FillProperties and FillRs read and write only its first
    ''' row.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property SubHeadID() As Short
        Get
            SubHeadID = mvarSubHeadID
        End Get
        Set(ByVal Value As Short)
            mvarSubHeadID = Value
        End Set
    End Property
    Public Property ScrollAlpha() As String
        Get
            ScrollAlpha = mvarScrollAlpha
        End Get
        Set(ByVal Value As String)
            mvarScrollAlpha = Value
        End Set
    End Property
    Public Property ScrollNo() As Int32
        Get
            ScrollNo = mvarScrollNo
        End Get
        Set(ByVal Value As Int32)
            mvarScrollNo = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' A DBNull column becomes 0 or an empty string; e.g. a row with ScrollNo DBNull and
            ' ScrollAlpha "A" gives ScrollNo 0 and ScrollAlpha "A". IIf evaluates both branches,
            ' and with Option Strict Off its Object result is converted implicitly to the property
            ' type.
            BranchCode = IIf(IsDBNull(rsMain.Rows.Item(0).Item("BranchCode")), 0, rsMain.Rows.Item(0).Item("BranchCode"))
            SubHeadID = IIf(IsDBNull(rsMain.Rows.Item(0).Item("SubHeadID")), 0, rsMain.Rows.Item(0).Item("SubHeadID"))
            ScrollAlpha = IIf(IsDBNull(rsMain.Rows.Item(0).Item("ScrollAlpha")), "", rsMain.Rows.Item(0).Item("ScrollAlpha"))
            ScrollNo = IIf(IsDBNull(rsMain.Rows.Item(0).Item("ScrollNo")), 0, rsMain.Rows.Item(0).Item("ScrollNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows.Item(0)
            ' Mirror of FillProperties: 0 or an empty string is stored as DBNull, so a ScrollNo of
            ' 0 is saved as DBNull and reads back as 0.
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("SubHeadID") = IIf(SubHeadID = 0, DBNull.Value, SubHeadID)
            dr.Item("ScrollAlpha") = IIf(ScrollAlpha = "", DBNull.Value, ScrollAlpha)
            dr.Item("ScrollNo") = IIf(ScrollNo = 0, DBNull.Value, ScrollNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pBranchId As Int32, ByVal pSubHeadID As Short) As Boolean
        Dim R As dOLTASBranchScroll
        Try
            R = New dOLTASBranchScroll
            rsMain = R.GetRecord(pBranchId, pSubHeadID)
            ' An empty result returns False, the function's default, and leaves the properties
            ' unchanged.
            If rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            R = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim R As dOLTASBranchScroll
        Dim StatusId As Short
        Dim bcode As Int32

        Try
            R = New dOLTASBranchScroll
            StatusId = 0
            bcode = 0

            ' In Insert mode, or when nothing has been loaded, rsMain is reloaded through
            ' GetRecord for the current branch with sub-head 0 and a new row is appended; FillRs
            ' still writes row 0 of the table.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(mvarBranchCode, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The success flag is whatever the data layer reports for the whole table.
            InsertUpdateRecord = R.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            R = Nothing
        End Try
    End Function

End Class
