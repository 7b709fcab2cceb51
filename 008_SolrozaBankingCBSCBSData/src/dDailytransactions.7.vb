' Builds SQL text for the DailyTransactions table and runs it through OpenDataTable with the
' class's TableName, returning a DataTable or a count. The correction and deletion list first
' collects optional filter fragments from range and option parameters. It then appends them to a
' base join of transactions, accounts, transaction types and users, after the authorisation-stage
' conditions. Parameter values, including enum values as numbers, are concatenated straight into
' the SQL. Any exception is rethrown through LANVOVEXError with the method name and g_modName.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Lists Status=0 rows whose TransactionCode equals pBranchId, with type, operator and account
    ''' name joined in. iInd picks the stage: 1 adds Authorised=0, 2 (corrections) adds authorised
    ''' rows not flagged deleted, and 3 (rollback) adds authorised rows with DeleteFlag=1. Any other
    ''' iInd adds no stage filter.
    ''' </summary>
    Public Function GetListForTrnCorrection_Deletion(ByVal iInd As Int16, ByVal pBranchId As Integer, ByVal pSelOption As Int16, ByVal pFromNode As Integer, ByVal pToNode As Integer, _
                                                     ByVal pFromRecNo As Integer, ByVal pToRecNo As Integer, ByVal pFromAmt As Decimal, ByVal pToAmt As Decimal, Optional ByVal pOnlyNonTD As Boolean = False) As DataTable
        Dim strRange As String = ""
        Dim qry As String
        Dim sSgen As String = ""
        Dim rec As String = ""

        Try

            ' Each range pair follows the same rule. A lower bound of zero or less skips the
            ' filter, and an upper bound of zero matches the lower bound exactly. For example,
            ' pFromNode=3 with pToNode=0 gives "And D.EntryNode=3", and with pToNode=7 gives
            ' "Between 3 And 7".
            If pFromNode > 0 Then
                If pToNode = 0 Then
                    strRange = " And D.EntryNode=" & pFromNode
                Else
                    strRange = " And D.EntryNode Between " & pFromNode & " And " & pToNode
                End If
            End If

            If pFromRecNo > 0 Then
                If pToRecNo = 0 Then
                    strRange = strRange & " And D.Auto=" & pFromRecNo
                Else
                    strRange = strRange & " And D.Auto Between " & pFromRecNo & " And " & pToRecNo
                End If
            End If

            If pFromAmt > 0 Then
                ' Corrections and rollbacks (iInd 2 or 3) compare the range against
                ' currencyAmount, while other stages compare it against Amount.
                If iInd = 2 Or iInd = 3 Then
                    If pToAmt = 0 Then
                        strRange = strRange & " And D.currencyAmount=" & pFromAmt
                    Else
                        strRange = strRange & " And D.currencyAmount Between " & pFromAmt & " And " & pToAmt
                    End If
                Else
                    If pToAmt = 0 Then
                        strRange = strRange & " And D.Amount=" & pFromAmt
                    Else
                        strRange = strRange & " And D.Amount Between " & pFromAmt & " And " & pToAmt
                    End If
                End If
            End If

            ' Options 1 and 2 keep crdr 1/3 or 4/6 rows whose batch holds a crdr 1 or 4 row. They
            ' exclude branch HO accounts, exclude nostro GL accounts unless cashieroption is 14 or
            ' 15, and exclude DrORCr vouchers.
            If pSelOption = 1 Then
                strRange = strRange & " and D.crdr in (1,3) and D.TDBatchNumber in (select d1.TDBatchNumber from dailytransactions d1 where d1.crdr=1) " & _
                            " and D.Acno not in (select HOaccountnumber from BranchHOAccounts where HOaccountnumber is not null) " & _
                            " and (D.cashieroption = 14 or D.Acno not in (select NostroGLAcNo from Currency where NostroGLAcNo is not null) ) " & _
                            " and D.VoucherType<>" & VoucherTypesEnum.DrORCr
            ElseIf pSelOption = 2 Then
                strRange = strRange & " and D.crdr in (4,6) and D.TDBatchNumber in (select d1.TDBatchNumber from dailytransactions d1 where d1.crdr=4) " & _
                            " and D.Acno not in (select HOaccountnumber from BranchHOAccounts where HOaccountnumber is not null) " & _
                            " and (D.cashieroption = 15 or D.Acno not in (select NostroGLAcNo from Currency where NostroGLAcNo is not null) ) " & _
                           " and D.VoucherType<>" & VoucherTypesEnum.DrORCr
            ElseIf pSelOption = 3 Then
                strRange = strRange & " And D.CrDr=" & DailyType.Debits
            ElseIf pSelOption = 4 Then
                strRange = strRange & " And D.CrDr=" & DailyType.Credits
            ElseIf pSelOption = 5 Then
                ' Options 5 and 6 keep rows of a single CrDr type that are not system-generated
                ' (null counts as 0) and whose batch has no crdr 1 or 4 row.
                strRange = strRange & " And D.CrDr=" & DailyType.TDCash & " and " & GetIsNullForSQL() & "(d.systemgenerated,0) = 0 and D.TDBatchNumber not in (select d1.TDBatchNumber from dailytransactions d1 where d1.crdr in (1,4)) "
            ElseIf pSelOption = 6 Then
                strRange = strRange & " And D.CrDr=" & DailyType.TDTrans & " and " & GetIsNullForSQL() & "(d.systemgenerated,0) = 0 and D.TDBatchNumber not in (select d1.TDBatchNumber from dailytransactions d1 where d1.crdr in (1,4)) "
            ElseIf pSelOption = 0 Then
                ' With option 0, crdr 1, 2, 4 and 5 always qualify. When pOnlyNonTD is set, crdr 3
                ' and 6 rows qualify only if VoucherTakenFrom is 13; otherwise they need a batch
                ' containing a crdr 1 or 4 row.
                If pOnlyNonTD Then
                    strRange &= " And (D.CrDr in (1,2,4,5) or (D.CrDr in (3,6) and D.VoucherTakenFrom=13))"
                Else
                    strRange &= " And (D.CrDr in (1,2,4,5) or (D.CrDr in (3,6) and D.TDBatchNumber in (select d1.TDBatchNumber from dailytransactions d1 where d1.crdr in (1,4))))"
                End If
            End If

            ' Remarks is looked up from the en-US rejectcode description, and a null
            ' CorrectionAuthoriser is returned as 0.
            qry = "Select D.Auto,A.Acno,A.Name,D.DepositNumber,T.Name as TrnsactionType,D.ChequeNumber,D.Amount,U.AlphaCode, D.EntryNode,D.Type,D.Operator,D.VoucherType,D.VoucherTakenFrom,D.CrDr,d.currencyCode,d.CurrencyRate,d.CurrencyAmount,(select description from rejectcode where code=D.RejectCode and langid='en-US') as Remarks,d.BranchCode," & GetIsNullForSQL() & "(d.CorrectionAuthoriser,0) as CorrectionAuthoriser " & _
                  "From DailyTransactions D,Accounts A,TransactionType T,Users U Where D.Acno = A.Acno " & _
                  "And D.TransactionCode = " & pBranchId & " And D.Type = T.Code" & _
                  " And D.Operator = U.Code And D.Status=0 "

            ' pOnlyNonTD also drops accounts whose BaseType is 6.
            If pOnlyNonTD Then
                qry &= " And A.BaseType <> 6 "
            End If

            If iInd = 1 Then
                qry &= " And D.Authorised=0"
            ElseIf iInd = 2 Then         'Corrections
                ' System-generated rows appear only when branchcode differs from transactioncode
                ' and actype is not 1 or 2. Batches found in TrnCashInTransit for the current
                ' BankParameters working date with RecdByBranch=1 are left out.
                qry &= " And D.Authorised=1 And D.Status=0 And D.VoucherTakenFrom Not In (" & ModuleTypesEnum.CashIntransit & "," & ModuleTypesEnum.ZeroPostings & ")" & _
                " And ((D.SystemGenerated=0 Or D.SystemGenerated Is Null) or (D.SystemGenerated =1 and d.branchcode <> d.transactioncode and d.actype not in(1,2))) " & _
                " And (D.DeleteFlag Is Null Or D.DeleteFlag=0) and d.TDBatchNumber not in(select TDBatchNumber from TrnCashInTransit c inner Join BankParameters b on  b.WorkingDate = c.TrnDate and RecdByBranch=1) "
            ElseIf iInd = 3 Then 'RollBack
                qry &= " And D.Authorised=1 And D.Status=0 And D.VoucherTakenFrom Not In (" & ModuleTypesEnum.CashIntransit & "," & ModuleTypesEnum.ZeroPostings & ")" & _
                " And ((D.SystemGenerated=0 Or D.SystemGenerated Is Null) or (D.SystemGenerated =1 and d.branchcode <> d.transactioncode and d.actype not in(1,2))) And D.DeleteFlag=1"
            End If

            ' The range and option filters are appended after the stage conditions, so they apply
            ' under every iInd value, and the result is sorted by Auto.
            qry &= strRange & " Order By D.Auto"

            Return OpenDataTable(qry, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTrnCorrection_Deletion", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows for pAcno whose Status is 0 or null, skipping the row whose Auto equals
    ''' pDontCompareAuto. Authorised and Unauthorised add a filter on the Authorised flag, and any
    ''' other AuthoriseStatusEnum value counts both.
    ''' </summary>
    Public Function GetCountofRDRecords(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pDontCompareAuto As Integer, ByVal pAuthoType As AuthoriseStatusEnum) As Integer
        Dim VDt As New DataTable
        Dim query As String
        Try
            query = "Select Count(*)" & _
                    " From DailyTransactions" & _
                    " Where Acno=" & pAcno & " And " & GetIsNullForSQL() & "(Status,0)=0 And Auto<>" & pDontCompareAuto
            If pAuthoType = AuthoriseStatusEnum.Authorised Then
                query = query + " And Authorised=1"
            ElseIf pAuthoType = AuthoriseStatusEnum.Unauthorised Then
                query = query + " And Authorised=0"
            End If
            VDt = OpenDataTable(query, TableName, True)
            ' A DBNull count returns 0. An empty table falls through to the end of the function,
            ' which yields Integer's default of 0.
            If VDt.Rows.Count <> 0 Then
                If IsDBNull(VDt.Rows(0).Item(0)) Then
                    Return 0
                End If
                ' The Object count is converted implicitly to Integer on return.
                Return VDt.Rows(0).Item(0)
            End If
            VDt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCountofRDRecords", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Selects, through dbHelper's select text for DailyTransactions, the rows matching scroll id,
    ''' branch code, crdr, voucher type and source module exactly, with the enum arguments written
    ''' as their numeric values.
    ''' </summary>
    Public Overloads Function GetRecByScrollIdAndCrDr(ByVal pScrollId As Integer, ByVal pBranchId As Integer, ByVal pCrDr As Short, ByVal pVchType As VoucherTypesEnum, ByVal pVchTakenFrom As ModuleTypesEnum) As DataTable
        Dim DT As New DataTable
        Dim qry As String
        Try
            qry = dbHelper.GetSelectQuery("DailyTransactions") & _
                  " where ScrollId = " & pScrollId & " and BranchCode = " & pBranchId & " and crdr =  " & pCrDr & " and VoucherType = " & pVchType & " and VoucherTakenFrom = " & pVchTakenFrom
            DT = OpenDataTable(qry, TableName, True)
            Return DT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecByScrollIdAndCrDr", g_modName, True)
        End Try
    End Function

End Class
