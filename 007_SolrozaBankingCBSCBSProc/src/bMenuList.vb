' Every method creates a new dMenuList for the call, passes its arguments through untouched and
' returns the result directly, so instances hold no state between calls.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Passes each call to dMenuList. Any failure is rethrown through LANVOVEXError with the method name
''' and this module name.
''' </summary>
Public Class bMenuList
    Inherits BusinessCommon
    Private rsMain As DataTable
    Private dr As DataRow
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMenuList"
#Region "Public Methods Of Class ..."
    ''' <summary>
    ''' The branch type and the optional blnSystemLock, False when omitted, go to the data object
    ''' along with the user level.
    ''' </summary>
    Public Function GetAllMenus(ByVal iUserLevel As Integer, ByVal pBrType As EnumClass.BranchTypeEnum, Optional ByVal blnSystemLock As Boolean = False) As DataTable
        Try
            Dim objMenuList As New dMenuList
            GetAllMenus = objMenuList.GetAllMenus(iUserLevel, pBrType, blnSystemLock)
            objMenuList = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllMenus", g_modName)
        End Try
    End Function

    Public Function GetMenu(ByVal MenuID As Long) As DataTable
        Try
            Dim objMenuList As New dMenuList
            GetMenu = objMenuList.GetMenu(MenuID)
            objMenuList = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenu", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The table is accepted ByRef and passed straight to the data object's InsertUpdateRecord; the
    ''' Boolean is that save's result, unchecked here.
    ''' </summary>
    Public Function UpdateMenuRights(ByRef rs As DataTable) As Boolean
        Dim objMenuList As dMenuList
        Try
            objMenuList = New dMenuList
            UpdateMenuRights = objMenuList.InsertUpdateRecord(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMenuRights", g_modName)
        Finally
            objMenuList = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Permission is decided by the data object from the Short user level and Integer program id;
    ''' this layer adds nothing to it.
    ''' </summary>
    Public Function IsFunctionAllow(ByVal pUserLvl As Short, ByVal pProgId As Integer) As Boolean
        Dim objMenuList As dMenuList
        Try
            objMenuList = New dMenuList
            IsFunctionAllow = objMenuList.IsFunctionAllow(pUserLvl, pProgId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFunctionAllow", g_modName)
        Finally
            objMenuList = Nothing
        End Try
    End Function
    Public Function GetMenus(ByVal pMenuType As Short) As DataTable
        Dim objMenuList As dMenuList
        ' Sets the result to Nothing before the call; since the Catch always rethrows, a caller
        ' only ever gets the table the data object returned.
        GetMenus = Nothing
        Try
            objMenuList = New dMenuList
            GetMenus = objMenuList.GetMenus(pMenuType)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenus", g_modName)
        Finally
            objMenuList = Nothing
        End Try
    End Function
#End Region
End Class
