' Forwards currency rate reads, updates and validity checks to the data layer without changing any
' argument or result. UpdateCurrencyRate passes pErrorMessage by reference, so whatever message
' the data object sets there reaches the caller alongside the Boolean result.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports System.Web
Imports System.Data.OleDb
''' <summary>
''' Thin pass-through to dCurrencyRateParameter. Each call builds a new data object and releases it
''' in Finally. Any error is rethrown through LANVOVEXError, tagged with gModuleName.
''' </summary>
Public Class bCurrencyRateParameter
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCurrencyRateParameter"
    ''' <summary>
    ''' pTrnDate is untyped and defaults to Nothing. It is handed on unchanged, so the data object
    ''' decides how a missing date is treated.
    ''' </summary>
    Public Function GetCurrencyRate(Optional ByVal pTrnDate = Nothing) As DataTable
        Dim lCurrencyRateData As dCurrencyRateParameter
        Try
            lCurrencyRateData = New dCurrencyRateParameter
            Return lCurrencyRateData.GetCurrencyRate(pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lCurrencyRateData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' All seven arguments go to the data object in the same order they arrive.
    ''' </summary>
    Public Function UpdateCurrencyRate(ByVal pData As String, ByRef pErrorMessage As String, _
                                    ByVal Terminalid As Integer, _
                                    ByVal BranchCode As Integer, ByVal OprUserId As Integer, _
                                    ByVal OprRunDate As Date, ByVal AuthoInd As Integer) As Boolean
        Dim lCurrencyRateData As dCurrencyRateParameter
        Try
            lCurrencyRateData = New dCurrencyRateParameter
            Return lCurrencyRateData.UpdateCurrencyRate(pData, pErrorMessage, Terminalid, BranchCode, OprUserId, OprRunDate, AuthoInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lCurrencyRateData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data object's verdict on pRate for pCurrencyCode. Any failure surfaces as a
    ''' wrapped exception, not as False.
    ''' </summary>
    Public Function ValidateRate(ByVal pCurrencyCode As String, ByVal pRate As Double) As Boolean
        Dim lCurrencyRateData As dCurrencyRateParameter
        Try
            lCurrencyRateData = New dCurrencyRateParameter
            Return lCurrencyRateData.ValidateRate(pCurrencyCode, pRate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateRate", gModuleName)
        Finally
            lCurrencyRateData = Nothing
        End Try
    End Function
End Class
