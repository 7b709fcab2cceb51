' Fetches a customer's account and transaction details for a date range from dAML. The results
' come back through the ByRef output parameters: an account table, credit and debit tables, two
' transfer tables, the customer name and an error message. The Boolean result comes straight from
' the data layer, and exceptions are rewrapped by LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class bAML
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Const gModuleName As String = "CBSProc.bAML"

    Public Function GetCustomerAcTransInfo(ByVal pCustID As Long, ByVal pWorkingDate As Date, _
                                     ByVal pTransStDate As Date, ByVal pTransEndDate As Date, _
                                     ByRef poutdtAcInfo As DataTable, _
                                     ByRef poutdtCrInfo As DataTable, _
                                     ByRef poutdtDrInfo As DataTable, _
                                     ByRef poutdtDrTrfInfo As DataTable, _
                                     ByRef poutdtCrDrTrfInfo As DataTable, _
                                     ByRef poutCustName As String, _
                                     ByRef poutErrMsg As String) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dAML

        Try
            objData = New Solroza.Banking.CBS.CBSData.dAML

            GetCustomerAcTransInfo = objData.GetCustomerAcTransInfo(pCustID, pWorkingDate, pTransStDate, pTransEndDate, _
                                                                    poutdtAcInfo, _
                                                                    poutdtCrInfo, _
                                                                    poutdtDrInfo, _
                                                                    poutdtDrTrfInfo, _
                                                                    poutdtCrDrTrfInfo, _
                                                                    poutCustName, _
                                                                    poutErrMsg)

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerAcTransInfo", gModuleName)
        Finally
            ' Finally runs on both success and failure, so the reference is dropped even when the
            ' data-layer call throws.
            objData = Nothing
        End Try
    End Function

End Class
