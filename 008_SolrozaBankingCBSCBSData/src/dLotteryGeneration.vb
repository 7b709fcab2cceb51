' Reads and writes LotteryGeneration ticket rows and builds the SQL that lists unprinted tickets,
' marks them printed and extracts account balances into a numbered LotteryDataExtraction batch.
' Each method builds its SQL as text and runs it through the inherited helpers OpenDataTable,
' UpdateDataTable, ExecuteQuery or ExecuteScalar. Any exception is rethrown through LANVOVEXError
' with the method and module name. GetRsToPrintReport and UpdatePrintStatus share the same
' unprinted test (isprinted 0 or null), period dates, branch range and account type. The update
' can therefore mark as printed the tickets the report just listed.
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSUserRightsEnums
Imports Solroza.Banking.CBS.Enums
Public Class dLotteryGeneration : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLotteryGeneration"
    Protected Const TableName As String = "LotteryGeneration"
    ''' <summary>
    ''' When sQuery is supplied it replaces the default query entirely and pAuto is ignored;
    ''' otherwise the single row with that Auto is loaded using the table's field list.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from LotteryGeneration where Auto = " & pAuto
            Else
                sSQL = sQuery
            End If
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rows in the Added state get the next LotteryGeneration auto number before saving, while
    ''' modified or deleted rows pass straight to UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim Dr As DataRow
            For Each Dr In rs.Rows
                If Dr.RowState = DataRowState.Added Then
                    Dr("auto") = GetNextAutoNo(TableName)
                    ' Copying auto into ticketnumber makes each new ticket's number equal to its
                    ' auto number, so this must follow the assignment above.
                    Dr("ticketnumber") = Dr("auto")
                End If
            Next
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetNextLotteryBatchID() As Long
        Try
            Dim rs As DataTable
            ' The null function turns Max on an empty table into 0, so the first batch is 1; with
            ' a highest BatchID of 7 the result is 8.
            rs = OpenDataTable("Select " & GetIsNullForSQL() & "(Max(BatchID),0)+ 1 as NewValue from LotteryGeneration")
            ' Rows.Count is used as a Boolean, so a nonzero count is true; with no rows the
            ' function returns its default of 0.
            If rs.Rows.Count Then
                GetNextLotteryBatchID = VB.IIf(IsDBNull(rs.Rows(0)(0)), 1, rs.Rows(0)(0))
            End If
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextLotteryBatchID", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Counts unprinted tickets per generation period (fromdate, todate, generatedate) for accounts
    ''' in the branch range whose type matches pAcType. It also requires the account's currency to
    ''' match the type's currency, compared case-insensitively.
    ''' </summary>
    Public Function GetRsForPrintSelection(ByVal pIsRePrint As Boolean, ByVal pFromBrCode As Long, ByVal pToBrCode As Long, ByVal pAcType As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromTicketNo As Long, ByVal pToTicketNo As Long) As DataTable
        Try
            Dim sSQL As String
            sSQL = "select l.fromdate,l.todate,l.generatedate,count(l.acno) as TotalTickets " & _
                    "from lotterygeneration l,accounttype a1,accounts a where (l.isprinted=0 or l.isprinted is null) and l.Acno = a.Acno And a.BranchCode between " & _
                    pFromBrCode & " and " & pToBrCode & " And a.AcType = a1.Code And UPPER(a.CurrencyCode)=UPPER(a1.CurrencyCode) And a1.Code = " & _
                    pAcType & _
                    " group by l.fromdate,l.todate,l.generatedate"
            Return (OpenDataTable(sSQL))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPrintSelection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists one period's unprinted tickets with account name, units and the customer's two cell
    ''' numbers, ordered by account number. The from and to dates must equal the stored values
    ''' exactly as formatted by GetDateStringForSQL.
    ''' </summary>
    Public Function GetRsToPrintReport(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromBrCode As Long, ByVal pToBrCode As Long, ByVal pAcType As Integer, ByVal pTicketNumber As Long) As DataTable
        Try
            Dim sSQL As String
            sSQL = "select a.acno,a.name,l.ticketnumber,l.totalunits,c.cellno1,c.cellno2 " & _
                    "from accounts a,lotterygeneration l,customer c " & _
                    "Where a.Acno = l.Acno And a.CustomerNumber = c.Code and (l.isprinted=0 or l.isprinted is null) and l.fromdate='" & _
                    GetDateStringForSQL(pFromDate) & "' and l.todate='" & GetDateStringForSQL(pToDate) & "' and a.branchcode between " & _
                    pFromBrCode & " and " & pToBrCode & " and a.actype=" & pAcType

            sSQL = sSQL & " order by a.acno"
            Return (OpenDataTable(sSQL))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsToPrintReport", gModuleName)
        End Try
    End Function
    Public Function UpdatePrintStatus(ByVal pWorkingDate As Date, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromBrCode As Long, ByVal pToBrCode As Long, ByVal pAcType As Integer, ByVal pTicketNumber As Long) As Boolean
        Try
            Dim sSQL As String
            ' Oracle has no UPDATE ... FROM join, so this branch sets both columns from a Dual
            ' subselect and limits accounts with an IN subquery. Other databases join accounts
            ' directly in the update.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "update lotterygeneration L set (isprinted,PrintDate)=  " & _
                     "(Select 1,'" & GetDateStringForSQL(pWorkingDate) & "' From Dual) " & _
                    " Where L.fromdate='" & _
                     GetDateStringForSQL(pFromDate) & "' and L.todate='" & GetDateStringForSQL(pToDate) & _
                     "' And (L.isprinted=0 or L.isprinted is null) " & _
                    " And L.acno in  (select a.acno from accounts a Where a.branchcode between " & _
                     pFromBrCode & " and " & pToBrCode & " and a.actype=" & pAcType & ") "
            Else
                sSQL = "update l set isprinted=1,PrintDate='" & pWorkingDate.ToString(SQLDATEFORMAT) & "' " & _
                       "from lotterygeneration l,accounts a " & _
                       "where l.acno=a.acno and l.fromdate='" & _
                       GetDateStringForSQL(pFromDate) & "' and l.todate='" & GetDateStringForSQL(pToDate) & _
                       "' and (l.isprinted=0 or l.isprinted is null) and a.branchcode between " & _
                       pFromBrCode & " and " & pToBrCode & " and a.actype=" & pAcType
            End If
            ' Returns True whenever the statement runs without error, including when no rows
            ' matched.
            ExecuteQuery(sSQL)
            Return (True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePrintStatus", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies accounts whose status is not 9, within the type and branch ranges, into a new
    ''' extraction batch with cutoff and current balances and customer phone details. It then
    ''' removes rows below pMinBalance and returns how many remain; pOutBatchId passes the batch id
    ''' back.
    ''' </summary>
    Public Function LotteryDataExtractionForFenvelor(ByVal pWorkingDate As Date, ByVal pOperator As Decimal, ByVal pMinBalance As Decimal, _
            ByVal pCutoffDate As Date, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromBranch As Integer, _
            ByVal pToBranch As Integer, ByRef pOutBatchId As Integer) As Integer
        Try
            ' The batch id is taken first so the insert, the delete and the final count all work
            ' on the same batch.
            pOutBatchId = GetNextAutoNo("LotteryDataExtraction", "BatchId")
            Dim sSQL As String
            'Saving Account
            sSQL = "Insert Into LotteryDataExtraction(BatchId,BranchCode,AcNo,AcName,CustomerNumber,CutoffDateBalance,CurrentDateBalance,AcType,AlphaCode," & _
                  "GLAccountNumber,GLAccountName,ResPhone1,ResPhone2,OffPhone1,OffPhone2,CellPhone,ContactPhoneNo,CellNo1,CellNo2,CustCell,WorkingDate,EntryOpr,EntryTime) "
            ' The cutoff balance falls back in order: the closing balance on the cutoff date, then
            ' the opening balance of the first later day, then the current clear balance. For
            ' example, no row on the cutoff date but a next-day opening of 500 gives 500. INSERT
            ' ... SELECT fills columns by position, so the second GLAccountNumber expression, the
            ' GL account's name, lands in GLAccountName.
            sSQL = sSQL & "select " & pOutBatchId & " as BatchId, a.branchcode, a.acno,a.name as AcName, a.customernumber, " & _
            "cutoffdateBalance=isnull((select closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(pCutoffDate) & "'),isnull((select top 1 " & _
            "openingbalance from balances where acno=a.acno and trndate>'" & GetDateStringForSQL(pCutoffDate) & "' order by trndate),(am.clearbalance)))," & _
            vbTab & "CurrentDateBalance=am.clearbalance,a.actype,at.alphacode," & vbTab & "at.GLAccountNumber," & _
            "GLAccountNumber=(select Name from Accounts where acno=at.GLAccountNumber), c.ResPhone1, c.ResPhone2, c.OffPhone1, c.OffPhone2, c.CellPhone, " & _
            "c.ContactPhoneNo, c.CellNo1, c.CellNo2,CustCell=(Select Top 1 CellNo from custcelldetails where CustId=a.customernumber),'" & _
                    GetDateStringForSQL(pWorkingDate) & "' as WorkingDate," & pOperator & " as EntryOpr,getdate() as EntryTime " & _
                    "from accounts a, accountmaster am, accounttype at, customer c" & vbTab & "where a.acno = am.acno " & _
                    "And a.actype = at.code And a.currencycode = at.currencycode " & _
                    "And a.customernumber = c.code  and a.status<>9  and a.actype between " & _
                    pFromAcType & " and " & pToAcType & " and a.BranchCode between " & pFromBranch & " and " & pToBranch
            ' UNION drops identical rows across the two parts, and the final ORDER BY sorts the
            ' combined result. For deposits, the current balance sums deposits, interest and
            ' excess interest less withdrawals, paid amounts and tax over deposits whose status is
            ' not 9. The cutoff balance sums each deposit's latest fdbalances closing balance on
            ' or before the cutoff date. It falls back to the current balance when none exist.
            sSQL = sSQL & "Union "
            'Deposits
            sSQL = sSQL & "select " & pOutBatchId & " as BatchId, a.branchcode, a.acno,a.name as AcName, a.customernumber, " & _
                    "cutoffdateBalance=IsNull(fd.cutoffdepBalance,dep.CurrDepBalance), CurrentDateBalance=dep.CurrDepBalance," & _
                    "a.actype,at.alphacode," & vbTab & "at.GLAccountNumber,GLAccountNumber=(select Name from Accounts where acno=at.GLAccountNumber)," & _
                    " c.ResPhone1, c.ResPhone2, c.OffPhone1, c.OffPhone2, c.CellPhone, " & _
            "c.ContactPhoneNo, c.CellNo1, c.CellNo2,CustCell=(Select Top 1 CellNo from custcelldetails where CustId=a.customernumber),'" & _
                    GetDateStringForSQL(pWorkingDate) & "' as WorkingDate," & pOperator & " as EntryOpr,getdate() as EntryTime " & _
                    "from accounts a, accounttype at, customer c, " & _
                    " (select d.acno, isnull(SUM(d.depositamount),0)-isnull(SUM(d.partwithdrawal),0) " & _
                    "  +isnull(SUM(d.interestamount),0)-isnull(SUM(d.partwithdrawaldue),0)  " & _
                    " -isnull(SUM(d.interestpaid),0) - isnull(SUM(d.partwithdrawalpaid),0)  " & _
                    " -isnull(SUM(d.cummulativetax),0)-isnull(SUM(d.partwithdrawaltax),0)  " & _
                    " +isnull(SUM(d.excessinterest),0) as CurrDepBalance from depositmaster d where d.status<>9 group by d.acno) dep " & _
                    " Left Outer Join " & _
                    "(select a.acno,SUM(a.Closingbalance) as cutoffdepBalance " & _
                    "   from fdbalances a where a.trndate=(select max(trndate) from fdbalances where acno=a.acno and depositnumber=a.depositnumber " & _
                    "and trndate<='" & GetDateStringForSQL(pCutoffDate) & "') group by a.acno) fd on dep.acno=fd.acno  " & _
                    "where a.acno = dep.acno " & _
                    "And a.actype = at.code And a.currencycode = at.currencycode " & _
                    "And a.customernumber = c.code  and a.status<>9  and a.actype between " & _
                    pFromAcType & " and " & pToAcType & " and a.BranchCode between " & pFromBranch & " and " & pToBranch & _
                    " Order by a.branchcode,a.acno"

            ' The delete runs only if the insert added rows. IsNull counts a null cutoff balance
            ' as 0, so with pMinBalance 1000 a balance of 999.99 is removed and exactly 1000 is
            ' kept.
            If ExecuteQuery(sSQL) > 0 Then 'delete entries less than minbalance
                ExecuteQuery("Delete from LotteryDataExtraction where BatchId=" & pOutBatchId & " and IsNull(CutoffDateBalance,0)<" & pMinBalance)
            End If
            Dim IReccount
            ' Counting after the delete means the return value reflects only rows that met the
            ' minimum; a DBNull result is treated as 0.
            IReccount = ExecuteScalar("select count(*) from LotteryDataExtraction where BatchId=" & pOutBatchId)
            If IsDBNull(IReccount) Then IReccount = 0
            LotteryDataExtractionForFenvelor = IReccount

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LotteryDataExtractionForFenvelor", gModuleName)
        Finally
        End Try
    End Function
End Class
