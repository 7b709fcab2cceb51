' Part of a business-layer class that passes deposit queries to the data layer and draws batch
' numbers from a running-number sequence; each method wraps any exception with its own name and
' the module name before rethrowing it.
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.DMX
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Common.Functions
Imports Solroza.Banking.CBS.Common.Functions.Services
Imports Solroza.Banking.CBS.Enums
Partial Public Class bDepositMaster

    Inherits BusinessCommon
    Implements IDisposable
#Region "Mapped Stored Procedures"
    Public Function GetListForDepositDetailForFlexi(ByRef AcNo As Long) As DataTable
        Try
            Dim objData As New dDepositmaster
            ' The account number goes straight to the data layer, and its table is returned
            ' unchanged.
            GetListForDepositDetailForFlexi = objData.GetListForDepositDetailForFlexi(AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDepositDetailForFlexi", g_modName)
        End Try
    End Function
#End Region
#Region "Mapped User Defined Function"

#End Region

#Region "Mapped Business Methods"

#End Region
#Region "Hand-Coded Calculate Business Methos"
    Private Function GetCorrectionBatchID() As Integer
        Try
            Dim objrunningnumber As New bRunningNumbers
            ' CInt throws if the next number exceeds the Integer range, and the handler below
            ' wraps that failure.
            GetCorrectionBatchID = CInt(objrunningnumber.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchID", g_modName)
        End Try
    End Function

#End Region

End Class
