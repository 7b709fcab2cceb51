' Serves net-banking limit rows, each identified by a description and a currency code. It can
' fetch one row, list them all, save a changed table as it is, and hand out the next BASETYPE
' number. Queries come from dbHelper.GetSelectQuery or inline SQL and run through the inherited
' OpenDataTable and UpdateDataTable. Errors are rethrown through LANVOVEXError.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Web.HttpContext
Imports System.Web
Imports Solroza.Banking.CBS.Functions

Public Class dCustNetBankLimits

   Inherits Solroza.Banking.CBS.CBSData.DataCommon
   Private Const g_modName As String = "Solroza.Banking.CBS.CBSData..dCustNetBankLimits"

#Region "Retreive"

   Public Function GetRecord(ByVal Descr As String, ByVal Currency As String, Optional ByVal sQuery As String = "") As DataTable
       Try
           Dim mQuery As String

           If sQuery.Length = 0 Then
               ' The match ignores case and surrounding spaces, and single quotes are doubled so
               ' the values stay inside the SQL literals. For example, " usd " matches a stored
               ' "USD".
               mQuery = dbHelper.GetSelectQuery("CustNetBankLimits") & " where UPPER(Description) = '" & Descr.Trim.ToUpper.Replace("'", "''") & "'" & _
                   " and UPPER(CurrencyCode) = '" & Currency.Trim.ToUpper.Replace("'", "''") & "'"
           Else
               mQuery = sQuery
           End If
           Return OpenDataTable(mQuery, "CustNetBankLimits")
       Catch ex As Exception
           Throw LANVOVEXError(ex, "GetRecord", g_modName)
       End Try
   End Function
#End Region

#Region "Update"
   Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
       Try
           ' Rows are saved exactly as given, so any key values must already be set by the caller.
           Return UpdateDataTable(dt)
       Catch ex As Exception
           Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
       End Try
   End Function
#End Region

#Region "Other Methods"
   Public Function GetList() As DataTable
       Try
           Dim mQuery As String

           mQuery = dbHelper.GetSelectQuery("CustNetBankLimits")

           Return OpenDataTable(mQuery)
       Catch ex As Exception
           Throw LANVOVEXError(ex, "GetList()", g_modName)
       End Try
   End Function

   Public Function GetNextBaseType() As Integer
       Try
           Dim rs As DataTable
           Dim mBaseType As Integer

           rs = OpenDataTable("SELECT " & GetIsNullForSQL() & "(MAX(BASETYPE),0) +1 FROM CUSTNETBANKLIMITS")

           ' An empty table gives 0+1 = 1. The Else branch also turns any result of 0 or below
           ' into 1; for example, a largest BASETYPE of -3 yields -2, which becomes 1.
           If rs.Rows(0).Item(0) > 0 Then
               mBaseType = rs.Rows(0).Item(0)
           Else
               mBaseType = 1
           End If
           rs = Nothing
           Return mBaseType
       Catch ex As Exception
           Throw LANVOVEXError(ex, "GetNextBaseType()", g_modName)
       End Try
   End Function
#End Region

End Class
