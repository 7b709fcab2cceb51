' Loads the rows for a template code through dCustomerDefaults into rsMain and fills this object's
' properties from them when any exist.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSCommon
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSBusiness

Partial Public Class bCustomerDefaults
	Inherits BusinessCommon
    Public Function GetTypRecordVis(ByVal pTemplateCode As Short, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim cCustomerdefaults As dCustomerDefaults
        Try
            cCustomerdefaults = New dCustomerDefaults
            cCustomerdefaults = New dCustomerDefaults
            rsMain = cCustomerdefaults.GetTypRecordVis(pTemplateCode)
            ' A Nothing table or zero rows leaves the result False and properties unfilled.
            GetTypRecordVis = False
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillPropertiesTypeVis()
                    GetTypRecordVis = True
                End If
            End If
            cCustomerdefaults = Nothing

        Catch ex As Exception
            ' Exceptions are wrapped with the module name and rethrown, never returned as False.
            Throw LANVOVEXError(ex, "GetTypRecord", gModuleName)
        End Try
    End Function
End Class
