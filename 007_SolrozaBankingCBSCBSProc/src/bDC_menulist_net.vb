' Each public method builds its own dDC_menulist_net, forwards its arguments unchanged and returns
' that object's result as is, so nothing carries over from one call to the next.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Same calls as bMenuList plus GetMenuByParentID, all backed by dDC_menulist_net. Failures are
''' rethrown through LANVOVEXError with the method and module name.
''' </summary>
Public Class bDC_menulist_net
    Inherits BusinessCommon
    Private rsMain As DataTable
    Private dr As DataRow
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDC_menulist_net"
#Region "Public Methods Of Class ..."
    ''' <summary>
    ''' blnSystemLock defaults to False and travels with the user level and branch type; the table
    ''' returned is the data object's own.
    ''' </summary>
    Public Function GetAllMenus(ByVal iUserLevel As Integer, ByVal pBrType As EnumClass.BranchTypeEnum, Optional ByVal blnSystemLock As Boolean = False) As DataTable
        Try
            Dim objMenuList As New dDC_menulist_net
            GetAllMenus = objMenuList.GetAllMenus(iUserLevel, pBrType, blnSystemLock)
            objMenuList = Nothing
        Catch ex As Exception
            ' The caller never sees ex itself, only the exception LANVOVEXError builds from it
            ' with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetAllMenus", g_modName)
        End Try
    End Function

    Public Function GetMenu(ByVal MenuID As Long) As DataTable
        Try
            Dim objMenuList As New dDC_menulist_net
            GetMenu = objMenuList.GetMenu(MenuID)
            objMenuList = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenu", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The parent code arrives as Long and is passed on unchanged; which rows come back is decided
    ''' by the data object.
    ''' </summary>
    Public Function GetMenuByParentID(ByVal ParentCode As Long) As DataTable
        Try
            Dim objMenuList As New dDC_menulist_net
            GetMenuByParentID = objMenuList.GetMenuByParentID(ParentCode)
            objMenuList = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenuByParentID", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' rs is taken ByRef and handed straight to InsertUpdateRecord; the Boolean returned is that
    ''' save's own result, with no check or change added in this layer.
    ''' </summary>
    Public Function UpdateMenuRights(ByRef rs As DataTable) As Boolean

        Dim objMenuList As dDC_menulist_net

        Try
            objMenuList = New dDC_menulist_net
            UpdateMenuRights = objMenuList.InsertUpdateRecord(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMenuRights", g_modName)
        Finally
            objMenuList = Nothing
        End Try

    End Function

    Public Function IsFunctionAllow(ByVal pUserLvl As Short, ByVal pProgId As Integer) As Boolean
        Dim objMenuList As dDC_menulist_net
        Try
            objMenuList = New dDC_menulist_net
            IsFunctionAllow = objMenuList.IsFunctionAllow(pUserLvl, pProgId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFunctionAllow", g_modName)
        Finally
            objMenuList = Nothing
        End Try
    End Function

#End Region
End Class
