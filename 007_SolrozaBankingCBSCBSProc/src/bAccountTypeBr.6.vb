' Extends bAccountTypeBr with a correction batch number drawn from the running-number counter and
' a pass-through query for account types valid for opening, both rethrowing failures through
' LANVOVEXError.
Option Strict Off
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Drawing.Printing
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions

Partial Public Class bAccountTypeBr
    Inherits BusinessCommon
    Implements IDisposable

    'Changes Done on 111002
    Private Function GetCorrectionBatchID() As Integer
        Dim lBrNn As New bRunningNumbers
        Try
            ' The number comes from bRunningNumbers under the ChangeHistoryBatchID counter.
            GetCorrectionBatchID = lBrNn.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch EX As Exception
            Throw LANVOVEXError(EX, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
    'End of changes done on 111002

    Function GetValidListForAcOpeningKDCB(ByVal pBranchId As Integer, ByVal pWorkingdate As Date, ByVal pCurrencyCode As String, Optional ByVal customerBaseType As Short = 0, Optional ByVal mSecType As Short = 0) As DataTable
        Dim dAccountType As dAccountTypeBR
        Try
            dAccountType = New dAccountTypeBR
            ' The optional filters default to 0 and are forwarded to the data layer as given.
            Return dAccountType.GetValidListForAcOpeningKDCB(pBranchId, pWorkingdate, pCurrencyCode, customerBaseType, mSecType)
        Catch EX As Exception
            Throw LANVOVEXError(EX, "GetValidListForAcOpening", gModuleName)
        End Try
    End Function

End Class
