' Business-layer wrapper for changing the customer who holds a locker. Each operation creates a
' fresh data-layer object, delegates to it and rethrows any failure through LANVOVEXError with the
' method name and g_modName. A change is saved as pending by SaveLockerHolder and listed by
' GetUnAuthoriseRecordList, then a supervisor either passes or rejects it. PassRecord is the only
' method that adds work here: after the data layer accepts the pass, it draws a batch number and
' records the old and new customer codes in the change history. GetLockerAutoNo turns a branch,
' locker type and locker number into the locker key the other methods take.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bLockerHolderChange
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name that every catch block in this class passes to LANVOVEXError.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.dLockerHolderChange"

    Public Function GetRecord(ByVal pLockerAuto As Integer) As DataTable
        Dim dataLayer As Solroza.Banking.CBS.CBSData.dLockerHolderChange
        Try
            dataLayer = New Solroza.Banking.CBS.CBSData.dLockerHolderChange
            GetRecord = dataLayer.GetRecord(pLockerAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dataLayer = Nothing
        End Try
    End Function

    Public Function SaveLockerHolder(ByVal pLockerAuto As Integer, ByVal pOldCustNo As Integer, ByVal pNewCustNo As Integer, _
                ByVal pOperator As Integer, ByVal pEntryDate As Object, ByVal pEntryNode As Integer) As Boolean
        Dim dataLayer As Solroza.Banking.CBS.CBSData.dLockerHolderChange
        Try
            dataLayer = New Solroza.Banking.CBS.CBSData.dLockerHolderChange
            Return dataLayer.SaveLockerHolder(pLockerAuto, pOldCustNo, pNewCustNo, pOperator, pEntryDate, pEntryNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveLockerHolder", g_modName)
        Finally
            dataLayer = Nothing
        End Try
    End Function

    Public Function GetUnAuthoriseRecordList() As DataTable
        Dim dataLayer As Solroza.Banking.CBS.CBSData.dLockerHolderChange
        Try
            dataLayer = New Solroza.Banking.CBS.CBSData.dLockerHolderChange
            GetUnAuthoriseRecordList = dataLayer.GetUnAuthoriseRecordList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", g_modName)
        Finally
            dataLayer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the next value of the ChangeHistoryBatchID running number, so each call uses up one
    ''' number; only PassRecord calls it, once for each authorised change.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim bRunnNumb As New bRunningNumbers
        Try

            GetCorrectionBatchID = bRunnNumb.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", g_modName)
        End Try
    End Function

    Public Function PassRecord(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pLockerAuto As Integer, ByVal pOldCustNo As Integer, _
                ByVal pNewCustNo As Integer, ByVal pNewCustName As String, ByVal pSupervisor As Integer, ByVal pAuthoDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Dim dataLayer As Solroza.Banking.CBS.CBSData.dLockerHolderChange
        Dim AuditTrail As bChangeHistory
        Try
            dataLayer = New Solroza.Banking.CBS.CBSData.dLockerHolderChange
            ' The history entry is written only when the data layer reports success; otherwise the
            ' function ends with its default result of False.
            If dataLayer.PassRecord(pLockerAuto, pOldCustNo, pNewCustNo, pNewCustName, pSupervisor, pAuthoDate, pAuthoNode) Then

                AuditTrail = New bChangeHistory
                Dim vTr As Short = 1
                Dim vBatchID As Integer = GetCorrectionBatchID()

                ' Logs the holder change against account pAcNo, giving the old and new codes both
                ' as raw values and as labelled text; vTr of 1 reaches AddChanges as 1 after
                ' passing through CStr and then Val.
                AuditTrail.AddChanges(pBranchCode, vBatchID, "Accounts", "Code", _
                    pOldCustNo, "Old Customer Code: " & pOldCustNo, pNewCustNo, "New Customer Code: " & pNewCustNo, _
                    pAcNo, 0, pAuthoDate, pSupervisor, 0, 0, 0, DBNull.Value, 0, 0, Val(CStr(vTr)))

                PassRecord = True
            End If
        Catch ex As Exception
            ' A failure in GetCorrectionBatchID or AddChanges is rethrown here even though the
            ' data-layer pass has already returned True.
            Throw LANVOVEXError(ex, "PassRecord", g_modName)
        Finally
            dataLayer = Nothing
            AuditTrail = Nothing
        End Try
    End Function

    Public Function RejectRecord(ByVal pLockerAuto As Integer, ByVal pOldCustNo As Integer, ByVal pNewCustNo As Integer, _
                ByVal pSupervisor As Integer, ByVal pAuthoDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Dim dataLayer As Solroza.Banking.CBS.CBSData.dLockerHolderChange
        Try
            dataLayer = New Solroza.Banking.CBS.CBSData.dLockerHolderChange
            Return dataLayer.RejectRecord(pLockerAuto, pOldCustNo, pNewCustNo, pSupervisor, pAuthoDate, pAuthoNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRecord", g_modName)
        Finally
            dataLayer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the key the data layer finds for this branch, locker type and locker number, which
    ''' is the pLockerAuto value the other methods expect.
    ''' </summary>
    Public Function GetLockerAutoNo(ByVal pBranchCode As Integer, ByVal lockertype As String, ByVal plockernumber As Integer) As Integer
        Dim dataLayer As Solroza.Banking.CBS.CBSData.dLockerHolderChange
        Try
            dataLayer = New Solroza.Banking.CBS.CBSData.dLockerHolderChange
            GetLockerAutoNo = dataLayer.GetLockerAutoNo(pBranchCode, lockertype, plockernumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerAutoNo", g_modName)
        Finally
            dataLayer = Nothing
        End Try
    End Function
End Class
