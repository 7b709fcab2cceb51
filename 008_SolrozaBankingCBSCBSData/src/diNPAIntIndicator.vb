' Reads and saves rows of iNPAIntIndicator by account type: GetRecord filters on AcType, GetList
' adds each account type's Alphacode, and InsertUpdateRecord saves the table as given, assigning
' no key values.
Option Strict On
Option Explicit On 

Imports Solroza.Banking.CBS.iCBSEnums.GeneralEnums

Public Class diNPAIntIndicator
    Inherits DataCommon
    Private Const g_modName As String = "iCBSData.diNPAIntIndicator"

    Public Function GetRecord(ByVal pAcType As Short) As DataTable
        Try
            Dim SSQL As String
            SSQL = dbHelper.GetSelectQuery("iNPAIntIndicator") & " where AcType= " & pAcType
            Return OpenDataTable(SSQL, "iNPAIntIndicator", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim SSQL As String
            ' Account types are matched on code alone, with no currency condition, and indicator
            ' rows with no matching account type drop out of the list.
            SSQL = " select " & dbHelper.GetFieldNames("iNPAIntIndicator", "i") & ",a.Alphacode " _
                 & " from AccountType a,iNPAIntIndicator i where a.code = i.Actype "
            Return OpenDataTable(SSQL, "iNPAIntIndicator", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName, True)
        End Try
    End Function

End Class
