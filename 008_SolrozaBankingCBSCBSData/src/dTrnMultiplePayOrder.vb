' Keeps the multiple pay order batch table and links it to the cash and general ledger entries it
' is built from. GetGLAccountTransactionsList offers authorised cash credits on a GL account that
' no pending (Status=0) batch row references yet. GetEmptyDataTable supplies the schema for new
' rows, and AddRecords stamps one batch number on all of them before saving. The authorisation
' screens then list pending batches with GetUnAuthorisedList and GetListForAuthoDisplay, settle
' them through MarkStatusAsPassOrReject, and record follow-up links with UpdateDDPODailyAuto.
' MarkDailyTrnGLAcRecAsRejected reverses a source entry's effect on the ledger balances.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Public Class dTrnMultiplePayOrder
    Inherits DataCommon
    Const TableName As String = "TrnMultiplePayOrders"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnMultiplePayOrder"
    ''' <summary>
    ''' A row qualifies only if its daily entry and its cashier entry share Auto, branch and date,
    ''' and both are authorised. It must also be a credit (CrDr=1) cash voucher from source 13 whose
    ''' Status is NULL or 0. The NOT IN subquery drops any entry already referenced as DailyAuto by
    ''' a pending pay order row, so a credit already in a pending batch cannot be picked again.
    ''' </summary>
    Public Function GetGLAccountTransactionsList(ByVal pGlAcNo As Int64, ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim str As String
            ' The currency code is upper-cased and its single quotes are doubled, so a quote
            ' inside the code cannot end the SQL string literal early.
            str = "SELECT d.Auto,d.TrnDate,d.BranchCode,d.AcNo,d.Amount,d.ScrollID,d.TDBatchNumber " & _
                                 "FROM DailyTransactions d ,CashierTransactions c " & _
                                 "WHERE  c.Auto = d.CashierAuto AND c.BranchCode=d.BranchCode " & _
                                 "AND d.CashierAuto <> 0 AND d.TrnDate=c.TrnDate AND d.BranchCode=" & pBranchCode & " AND d.CurrencyCode='" & _
                                 pCurrencyCode.ToUpper.Replace("'", "''") & "' AND d.AcNo=" & pGlAcNo & " AND  d.CrDr=1 AND d.VoucherTakenFrom=13 AND d.VoucherType=" & VoucherTypesEnum.CashVoucher & " AND c.Authorised=1 " & _
                                 " AND d.Authorised=1 " & _
                                 "AND (d.Status IS NULL OR d.Status=0) AND d.Auto NOT IN(SELECT Distinct DailyAuto FROM TrnMultiplePayOrders " & _
                                 "WHERE TrnDate=d.TrnDate AND BranchCode=d.BranchCode AND Status=0)"
            dt = OpenDataTable(str, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLAccountTransactionsList", gModuleName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Expects rows shaped by GetEmptyDataTable, and writes every row with one batch number.
    ''' </summary>
    Public Function AddRecords(ByVal dt As DataTable) As Boolean
        Dim bResult As Boolean = False
        Try
            ' The batch number is fetched once before the loop, so every row in this call shares
            ' it. Batches from separate calls receive separate numbers.
            Dim BatchAuto As Integer = GetNextAutoNo(TableName, "BatchAuto")
            For Each dr As DataRow In dt.Rows
                ' AutoNo is drawn from the sequence only on SQL Server. On other database types
                ' the row's AutoNo is left as the caller set it.
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    dr.Item("AutoNo") = GetNextSequenceValue("SEQ_TrnMultiplePayOrders")
                End If
                dr.Item("BatchAuto") = BatchAuto
            Next
            bResult = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecords", gModuleName)
        End Try
        Return bResult
    End Function
    Public Function GetEmptyDataTable() As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strGetQuery As String = dbHelper.GetSelectQuery(TableName)
            ' The condition 1=2 is never true, so the query returns the table's columns with no
            ' rows. Callers fill this empty table and pass it to AddRecords.
            strGetQuery = strGetQuery & " WHERE 1=2"
            dt = OpenDataTable(strGetQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptyDataTable", gModuleName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Shows each pending row of a batch with its pay order account name. TotalAmount adds Amount,
    ''' Commission and Exchange, with a NULL charge counted as 0; for example, 1000 + NULL + 15
    ''' gives 1015. The CASE picks the issuing branch name from the constituent bank branch when
    ''' isforconstituentBank is 1, or from the branch master when it is 0 or NULL.
    ''' </summary>
    Public Function GetListForAuthoDisplay(ByVal BatchAuto As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sbChkBooksList As New StringBuilder
            Dim sQuery As String = ""
            sbChkBooksList.Append(" SELECT t.DailyAuto,t.TrnDate,t.BranchCode,t.AutoNo,t.POAcNo,a.Name as POAcName,t.Favouring,t.RemitterName,t.Amount,t.Commission,t.Exchange,t.Amount + " & _
                                         GetIsNullForSQL & "(t.Commission,0) + " & GetIsNullForSQL & "(t.Exchange,0) AS TotalAmount " & _
                                  "  ,case " & GetIsNullForSQL & "(isforconstituentBank,0) when 0 then bm.name when 1 then cb.name end IssuedBranchName " & _
                                  " FROM TrnMultiplePayOrders t left outer join constituentbranch cb on t.remConstituentBankCode=cb.cbcode and t.remconstituentbranchcode=cb.cbrcode  left outer join branchmaster bm on t.rembranchcode=bm.code" & _
                                  " ,Accounts a WHERE t.POAcNo=a.AcNo AND t.BatchAuto=" & BatchAuto & " AND t.Status=0 ORDER BY AutoNo")
            sQuery = sbChkBooksList.ToString
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthoDisplay", gModuleName)
        End Try
        Return dt
    End Function
    Public Function MarkStatusAsPassOrReject(ByVal pBatchAuto As Integer, ByVal pStatus As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim bResult As Boolean = False
        Try
            Dim strUpdate As String
            ' The update touches every row of the batch whatever its current status. The method
            ' returns True whenever the statement runs without an exception, even if no row
            ' matched.
            strUpdate = "UPDATE TrnMultiplePayOrders SET Status=" & pStatus & ",Spr=" & pSpr & ",AuthoNode=" & pAuthoNode & " WHERE BatchAuto=" & pBatchAuto
            ExecuteQuery(strUpdate)
            bResult = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatusAsPassOrReject", gModuleName)
        End Try
        Return bResult
    End Function
    Public Function GetRecordsByBatchAuto(ByVal pBatchAutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strGetQuery As String = dbHelper.GetSelectQuery(TableName)
            strGetQuery = strGetQuery & " WHERE Status=0 AND BatchAuto=" & pBatchAutoNo
            dt = OpenDataTable(strGetQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsByBatchAuto", gModuleName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Groups pending rows of one branch into one line per batch, operator and entry node.
    ''' SubTrcode is compared in upper case against DD when pDDPOInd is 1 and BC for any other
    ''' value. Unlike the display query, the total here adds only Amount and Commission, not
    ''' Exchange.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, ByVal pDDPOInd As Int16) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sQuery As String = "SELECT a.BatchAuto,SUM(a.Amount) + SUM(" & GetIsNullForSQL() & "(a.Commission,0)) TotalAmount,u.AlphaCode AS Opr,a.EntryNode " & _
                                " From TrnMultiplePayOrders a LEFT OUTER JOIN Users u ON a.Opr=u.Code WHERE a.BranchCode=" & pBranchCode & _
                                " AND UPPER(a.SubTrcode)='" & IIf(pDDPOInd = 1, "DD", "BC") & "'" & _
                                " AND a.Status=0 GROUP BY a.BatchAuto, u.AlphaCode,a.EntryNode "

            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Reverses one source daily transaction. It marks the entry with Status 1, points its cashier
    ''' entry at pNewDailyAuto, and takes the amount back out of the GL balances.
    ''' </summary>
    Public Function MarkDailyTrnGLAcRecAsRejected(ByVal pTrnAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pNewDailyAuto As Integer) As Boolean
        Dim bResult As Boolean = False
        Try
            Dim oDailyTrn As New dDailytransactions
            Dim dt As DataTable = oDailyTrn.GetRecord(pBranchCode, pTrnDate, pTrnAuto)
            ' A missing entry is treated as nothing to reverse, so the method reports success
            ' without touching any balance.
            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
                Return True
            End If
            ' Status 1 fails the "Status IS NULL OR Status=0" test in
            ' GetGLAccountTransactionsList, so the rejected entry is no longer offered for a new
            ' batch.
            dt.Rows(0).Item("Status") = 1
            Dim dAmount As Decimal = dt.Rows(0).Item("Amount")
            Dim lAccno As Int64 = dt.Rows(0).Item("AcNo")
            Dim iCashierAuto As Integer = CInt(CLng(dt.Rows(0).Item("CashierAuto")))
            bResult = UpdateDataTable(dt)

            ' The balance updates run only if the daily row was saved, so a failed save leaves
            ' both balances unchanged.
            If bResult Then
                Dim strUpdate As String = "UPDATE CashierTransactions SET DailyAuto=" & pNewDailyAuto & " WHERE Auto=" & iCashierAuto & _
                                            " AND BranchCode=" & pBranchCode & " AND TrnDate='" & GetDateStringForSQL(pTrnDate) & "'"
                ExecuteQuery(strUpdate)

                ' A NULL balance counts as 0 before the subtraction. For example, with an amount
                ' of 500, a ClearBalance of 2000 becomes 1500 and a NULL becomes -500. The same
                ' subtraction is applied to the branch's ClosingBalance on the next statement.
                strUpdate = "UPDATE GLPL SET ClearBalance=" & GetIsNullForSQL() & "(ClearBalance,0)-" & dAmount & " WHERE AcNo=" & lAccno

                ExecuteQuery(strUpdate)
                strUpdate = "UPDATE BranchGLPL SET ClosingBalance=" & GetIsNullForSQL() & "(ClosingBalance,0)-" & dAmount & " WHERE AcNo=" & lAccno & " AND BranchCode=" & pBranchCode
                ExecuteQuery(strUpdate)
                bResult = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDailyTrnGLAcRecAsRejected", gModuleName)
        End Try
        Return bResult
    End Function
    Public Function UpdateDDPODailyAuto(ByVal pAuto As Integer, ByVal pDDPODailyAuto As Integer) As Boolean
        Try
            ' Updates exactly one pay order row, chosen by its AutoNo rather than by its batch.
            Dim strUpdate As String = "UPDATE TrnMultiplePayOrders SET DDPODailyAuto=" & pDDPODailyAuto & " WHERE AutoNo=" & pAuto
            ExecuteQuery(strUpdate)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDDPODailyAuto", gModuleName)
        End Try
    End Function
End Class
