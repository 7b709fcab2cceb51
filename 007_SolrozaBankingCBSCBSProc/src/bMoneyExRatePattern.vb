' Passes currency rate pattern reads and updates straight to the data layer and adds no logic of
' its own.
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Stateless wrapper. Each call uses a new dMoneyExRatePattern and rethrows errors through
''' LANVOVEXError tagged with the method name.
''' </summary>
Public Class bMoneyExRatePattern
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bMoneyExRatePattern"

    Public Function GetCurrencyRatePattern(ByVal pCode As Integer) As DataTable
        Dim objData As dMoneyExRatePattern

        Try
            objData = New dMoneyExRatePattern
            Return objData.GetCurrencyRatePattern(pCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyRatePattern", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pErrorMessage is ByRef and goes straight to the data layer, so any message set there reaches
    ''' the caller. The terminal, branch, operator, run date and AuthoInd values are forwarded
    ''' without checks.
    ''' </summary>
    Public Function UpdateCurrencyRatePattern(ByVal pCode As Integer, ByVal pName As String, ByVal pData As String, ByRef pErrorMessage As String, _
                                       ByVal Terminalid As Int32, _
                                       ByVal BranchCode As Int32, _
                                       ByVal OprUserId As Int32, _
                                       ByVal OprRunDate As Date, _
                                       ByVal AuthoInd As Int32) As Boolean

        Dim objData As dMoneyExRatePattern

        Try
            objData = New dMoneyExRatePattern

            Return objData.UpdateCurrencyRatePattern(pCode, pName, pData, pErrorMessage, Terminalid, BranchCode, OprUserId, OprRunDate, AuthoInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCurrencyRatePattern", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
End Class
