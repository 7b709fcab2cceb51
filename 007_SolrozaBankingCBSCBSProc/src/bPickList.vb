' Passes query text to the data-layer pick-list class and returns the resulting DataTable, giving
' Nothing instead when anything fails.
Imports System.Data

Public Class bPickList
    Inherits BusinessCommon
    Const g_modName As String = "bPickList"

    '=====================================================================================================
    ' Function to get the data for the picklist
    '=====================================================================================================
    Function GetData(ByVal sQuery As String) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPickList
        Try
            objData = New Solroza.Banking.CBS.CBSData.dPickList
            Return objData.GetData(sQuery)
        Catch excp As Exception
            LANVOVEXError(excp, "GetRecord", g_modName)
            Return Nothing
        End Try

    End Function


End Class
