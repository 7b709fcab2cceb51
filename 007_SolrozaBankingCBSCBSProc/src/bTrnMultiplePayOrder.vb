' Forwards each multiple pay order request to a new CBSData.dTrnMultiplePayOrder created inside
' that call, so no data-layer object is kept between calls. Reads come back as DataTables and
' writes as Booleans, exactly as the data layer returns them. The shown code requires no call
' order, so any sequencing a batch needs is left to the caller and the data layer.
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

''' <summary>
''' Thin business wrapper. Each method builds its own data-layer object, passes its arguments
''' through unchanged and returns the result as is. No checks are made here. A failure never
''' comes back as False or Nothing; it is rethrown through LANVOVEXError with the method name and
''' gModuleName.
''' </summary>
Public Class bTrnMultiplePayOrder : Inherits BusinessCommon
#Region "Members"
    ''' <summary>
    ''' Every LANVOVEXError call passes this constant, so each rethrown failure carries this class's
    ''' full name. Renaming it changes the module name reported for every method here.
    ''' </summary>
    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bTrnMultiplePayOrder"
    ''' <summary>
    ''' No method shown here reads or writes ErrorStr, so it holds only what a caller assigns.
    ''' </summary>
    Public ErrorStr As String
#End Region

#Region "Methods"

    ''' <summary>
    ''' The Nothing start value reaches the caller only when the data layer itself returns Nothing,
    ''' because any exception leaves through the Catch.
    ''' </summary>
    Public Function GetGLAccountTransactionsList(ByVal pGlAcNo As Long, ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim dTrf As CBSData.dTrnMultiplePayOrder
        Dim dtTrf As DataTable = Nothing
        Try
            dTrf = New CBSData.dTrnMultiplePayOrder
            dtTrf = dTrf.GetGLAccountTransactionsList(pGlAcNo, pBranchCode, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLAccountTransactionsList", gModuleName)
        Finally
            ' Clearing the local in Finally only drops the reference. No Dispose or close is
            ' called on the data-layer object here.
            dTrf = Nothing
        End Try
        Return dtTrf
    End Function

    ''' <summary>
    ''' The table goes on with no check for empty tables, missing columns or bad rows. A False
    ''' result is passed back untouched, while a thrown error becomes a LANVOVEXError, so callers
    ''' must handle both outcomes.
    ''' </summary>
    Public Function AddRecords(ByVal dt As DataTable) As Boolean
        Dim dBKD As CBSData.dTrnMultiplePayOrder
        Dim boolOK As Boolean = False
        Try
            dBKD = New CBSData.dTrnMultiplePayOrder
            boolOK = dBKD.AddRecords(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecords", gModuleName)
        Finally
            dBKD = Nothing
        End Try
        Return boolOK
    End Function

    ''' <summary>
    ''' Nothing is built here, so the columns of the returned table are whatever the data layer's
    ''' GetEmptyDataTable defines.
    ''' </summary>
    Public Function GetEmptyDataTable() As DataTable
        Dim dt As DataTable = Nothing

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            dt = d.GetEmptyDataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptyDataTable", gModuleName)
        Finally
            d = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' BatchAuto is not checked for zero or negative values, so such input goes straight to the
    ''' data layer.
    ''' </summary>
    Public Function GetListForAuthoDisplay(ByVal BatchAuto As Integer) As DataTable
        Dim dt As DataTable = Nothing

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            dt = d.GetListForAuthoDisplay(BatchAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthoDisplay", gModuleName)
        Finally
            d = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' pStatus, pSpr and pAuthoNode go through as plain integers with no range or enum check, so
    ''' any value reaches the data layer.
    ''' </summary>
    Public Function MarkStatusAsPassOrReject(ByVal pBatchAuto As Integer, ByVal pStatus As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim boolUpdated As Boolean = False

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            boolUpdated = d.MarkStatusAsPassOrReject(pBatchAuto, pStatus, pSpr, pAuthoNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatusAsPassOrReject", gModuleName)
        Finally
            d = Nothing
        End Try
        Return boolUpdated
    End Function

    ''' <summary>
    ''' When no rows match, the result is whatever the data layer returns; nothing here turns it
    ''' into Nothing or an error.
    ''' </summary>
    Public Function GetRecordsByBatchAuto(ByVal pBatchAutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            dt = d.GetRecordsByBatchAuto(pBatchAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsByBatchAuto", gModuleName)
        Finally
            d = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' pDDPOInd stays a Short all the way through, with no mapping to other codes.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, ByVal pDDPOInd As Short) As DataTable
        Dim dt As DataTable = Nothing

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            dt = d.GetUnAuthorisedList(pBranchCode, pDDPOInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        Finally
            d = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' pTrnDate is passed with any time part intact, because nothing here strips it to a date.
    ''' </summary>
    Public Function MarkDailyTrnGLAcRecAsRejected(ByVal pTrnAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pNewDailyAuto As Integer) As Boolean
        Dim boolOK As Boolean = False

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            boolOK = d.MarkDailyTrnGLAcRecAsRejected(pTrnAuto, pTrnDate, pBranchCode, pNewDailyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDailyTrnGLAcRecAsRejected", gModuleName)
        Finally
            d = Nothing
        End Try
        Return boolOK
    End Function

    ''' <summary>
    ''' Both numbers are passed unchanged, with no check that pAuto names an existing record.
    ''' </summary>
    Public Function UpdateDDPODailyAuto(ByVal pAuto As Integer, ByVal pDDPODailyAuto As Integer) As Boolean
        Dim boolOK As Boolean = False

        Dim d As CBSData.dTrnMultiplePayOrder
        Try
            d = New CBSData.dTrnMultiplePayOrder
            boolOK = d.UpdateDDPODailyAuto(pAuto, pDDPODailyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDDPODailyAuto", gModuleName)
        Finally
            d = Nothing
        End Try
        Return boolOK
    End Function
#End Region

End Class
