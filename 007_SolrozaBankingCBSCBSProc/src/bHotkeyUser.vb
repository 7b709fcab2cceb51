' Keeps one user's binding of a hot key to a module, keyed by hot-key text and user ID, and passes
' it to and from CBSData.dHotKeyUser. GetRecord loads rsMain and fills the properties, and
' InsertUpdateRecord writes the properties into row 0 and saves the table. GetList and Delete hand
' straight through to the data layer. Unlike the hot-key definition class, nothing here writes
' change history.
Option Strict Off
Option Explicit On

Public Class bHotKeyUser
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bHotKeyUser"

    ''' <summary>
    ''' Holds the last table read by GetRecord, and only row 0 is ever copied to or from the
    ''' properties.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String
    Private WithEvents objData As New CBSData.dHotKeyUser
    Private mvarHotKey As String
    Private mvarUserID As Integer
    Private mvarModuleCode As Integer

    Public Property HotKey() As String
        Get
            HotKey = mvarHotKey
        End Get
        Set(ByVal Value As String)
            mvarHotKey = Value
        End Set
    End Property
    Public Property ModuleCode() As Integer
        Get
            ModuleCode = mvarModuleCode
        End Get
        Set(ByVal Value As Integer)
            mvarModuleCode = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            UserID = mvarUserID
        End Get
        Set(ByVal Value As Integer)
            mvarUserID = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Return
            If rsMain.Rows.Count = 0 Then Return
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Return
            HotKey = dr("HotKey").ToString()
            ModuleCode = dr("ModuleCode")
            ' ModuleCode and UserID have no null handling. A null in either column raises an
            ' error, which LANVOVEXError wraps.
            UserID = dr("UserID")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Return
            If rsMain.Rows.Count = 0 Then Return
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The hot key is trimmed and upper-cased before storage, so "ctrl+k " is saved as "CTRL+K".
    ''' The two numeric fields are copied unchanged.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Return
            dr("HotKey") = HotKey.Trim.ToUpper()
            dr("ModuleCode") = ModuleCode
            dr("UserID") = UserID
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' When there is no match, it sets ErrorStr from resource Trn0551 and returns False without
    ''' touching the properties.
    ''' </summary>
    Public Function GetRecord(ByVal HotKey As String, ByVal UserID As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(HotKey, UserID)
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
    ''' If an update runs without a prior GetRecord, rsMain is a new empty table. FillRs then skips
    ''' it, and the data layer receives a table with no rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The empty-key lookup reloads rsMain so that the added row has the table's
                ' columns. It may also set ErrorStr even though the insert continues.
                Call GetRecord("", 0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList(ByVal UserID As Integer) As DataTable
        Try
            Return objData.GetList(UserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same hot-key and user-ID pair that GetRecord uses, and returns the data
    ''' layer's result unchanged.
    ''' </summary>
    Public Function Delete(ByVal HotKey As String, ByVal UserID As Integer) As Boolean
        Try
            Return objData.Delete(HotKey, UserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)
        End Try
    End Function

End Class
