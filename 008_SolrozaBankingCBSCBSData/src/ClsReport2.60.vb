' Builds report datasets by composing SQL text and running it through OpenDataTable. It returns
' three kinds of data: one row pairing a voucher leg on a given account with the other legs of the
' same batch and scroll, a yes/no check for dividend detail rows, and per-branch locker status
' counts. Queries use the inherited GetIsNullForSQL and DBType so one method serves Oracle and the
' other database, with Oracle using rownum where the other uses TOP 1. Every method wraps any
' exception through LANVOVEXError with its own name and rethrows it.
Imports System.Data.OracleClient
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports System.Math
Imports System.Security.Cryptography

Partial Public Class ClsReport2
    Inherits clsCommon

#Region " MasterData Report "

    ''' <summary>
    ''' Returns the debit and credit sides of a voucher for one TDBatchNumber and ScrollID, as one
    ''' row from a cross join of two subqueries. Only legs with status null or 0 and Authorised = 1
    ''' are read. Because the two sides are cross joined, the result is empty when either side finds
    ''' no qualifying leg.
    ''' </summary>
    Public Function GetRecordForDividendAndSocietyPRTRecord(ByVal AcNo As Long, ByVal Type As Integer, ByVal TDBatchNo As Integer, ByVal TransactionDate As Date, ByVal mworkingdate As Date, ByVal scrollId As Integer) As DataTable

        Dim dtableReportData As DataTable
        Dim sql As StringBuilder = New StringBuilder
        Dim strTablename As String = ""

        Try
            ' Both dates are compared as text in the same SQL date format, so any part the format
            ' drops is ignored. A transaction dated on the working date is read from
            ' Dailytransactions.
            If TransactionDate.ToString(SQLDATEFORMAT(False), usCulture) = mworkingdate.ToString(SQLDATEFORMAT(False), usCulture) And TransactionDate.ToString(SQLDATEFORMAT(False), usCulture) = mworkingdate.ToString(SQLDATEFORMAT(False), usCulture) Then
                strTablename = " Dailytransactions "
            ElseIf GetTrnMonthTableName(TransactionDate, True) = GetTrnMonthTableName(TransactionDate, True) Then
                strTablename = (GetTrnMonthTableName(TransactionDate, True))
            Else
                strTablename = " monthlytransactions "
            End If


            dtableReportData = New DataTable
            ' Type 1: the leg posted to AcNo is the debit side, and the legs of all other accounts
            ' in the batch and scroll form the credit side.
            If Type = 1 Then
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                    sql.Append(" select * from ( ")
                    sql.Append(" select * from ( ")

                    ' Credit side on Oracle: CreditAcNo is the GL account number of the other
                    ' leg's account type. rownum < 2 keeps one row for the descriptive columns.
                    sql.Append(" select * from (SELECT at.GLaccountnumber as CreditAcNo, ")
                    sql.Append(" d.ChequeNumber as CreditChqNo, ")
                    sql.Append(" d.ChequeDate as CreditChqDate, ")
                    sql.Append(" d.TrnDate as CreditTrnDate, ")
                    sql.Append(" (select sum(da.Amount)  from " & strTablename & " da  ")
                    ' CreditAmount is a correlated sum over every qualifying other leg, not just
                    ' the row kept. With other legs of 300 and 200 it shows 500.
                    sql.Append(" where da.TDBatchNumber  = " & TDBatchNo & " and da.ScrollID = " & scrollId & " and da.acno  <> " & AcNo & " and " + GetIsNullForSQL() + "(da.status,0) = 0 and " + GetIsNullForSQL() + "(da.Authorised,0) =1) as CreditAmount ,d.Particulars as CreditParticulars ,d.VoucherType as CreditVoucherType,d.TdBatchNumber as CreditTdBatchNumber ,d.Scrollid as CreditScrollid ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append(" inner join AccountType at ")
                    sql.Append(" on a.actype  = at.Code ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  <> " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) where rownum < 2 )tab1) tab4 ")
                    sql.Append(" cross join ")

                    ' Debit side: the first qualifying leg whose account is AcNo, with that leg's
                    ' own amount.
                    sql.Append(" (select * from ( ")
                    sql.Append(" select * from (SELECT   ")
                    sql.Append(" d.acNo as DebitAcNo,d.ChequeNumber as DebitChqNo,d.ChequeDate ")
                    sql.Append(" as DebitChqDate,d.TrnDate as DebitTrnDate, ")
                    sql.Append(" d.Amount ")
                    sql.Append(" as DebitAmount ,d.Particulars as DebitParticulars , d.VoucherType as DebitVoucherType,d.TdBatchNumber as DebitTdBatchNumber ,d.Scrollid as DebitScrollid ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append("  inner join AccountType at ")
                    sql.Append(" on a.actype  = at.Code ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  = " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) where rownum < 2 )tab2) tab3 ")
                Else
                    ' On the other database, the credit account is the account-type GL number only
                    ' for urban cooperative banks. Any other bank nature shows the other leg's own
                    ' account number.
                    If getBankNature = Enums.EnumClass.BankNatureEnum.UrbanCooperativeBank Then
                        sql.Append(" select * from ( ")
                        sql.Append(" select * from ( ")
                        sql.Append(" SELECT top 1 at.GLaccountnumber as CreditAcNo, ")
                    Else
                        sql.Append(" select * from ( ")
                        sql.Append(" select * from ( ")
                        sql.Append(" SELECT top 1 d.acno as CreditAcNo, ")
                    End If

                    sql.Append(" d.ChequeNumber as CreditChqNo, ")
                    sql.Append(" d.ChequeDate as CreditChqDate, ")
                    sql.Append(" d.TrnDate as CreditTrnDate, ")
                    ' Same correlated sum as on Oracle, so the single credit row carries the total
                    ' of all other legs.
                    sql.Append(" (select sum(da.Amount)  from " & strTablename & " da  ")
                    sql.Append(" where da.TDBatchNumber  = " & TDBatchNo & " and da.ScrollID = " & scrollId & " and da.acno  <> " & AcNo & " and " + GetIsNullForSQL() + "(da.status,0) = 0 and " + GetIsNullForSQL() + "(da.Authorised,0) =1) as CreditAmount ,d.Particulars as CreditParticulars ,d.VoucherType as CreditVoucherType,d.TdBatchNumber as CreditTdBatchNumber ,d.Scrollid as CreditScrollid ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append(" inner join AccountType at ")
                    sql.Append(" on a.actype  = at.Code ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  <> " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) tab1) tab4 ")
                    sql.Append(" cross join ")

                    sql.Append(" (select * from ( ")
                    ' TOP 1 keeps a single debit row, matching rownum < 2 on Oracle.
                    sql.Append(" SELECT top 1  ")
                    sql.Append(" d.acNo as DebitAcNo,d.ChequeNumber as DebitChqNo,d.ChequeDate ")
                    sql.Append(" as DebitChqDate,d.TrnDate as DebitTrnDate, ")
                    sql.Append(" d.Amount ")
                    sql.Append(" as DebitAmount ,d.Particulars as DebitParticulars , d.VoucherType as DebitVoucherType,d.TdBatchNumber as DebitTdBatchNumber ,d.Scrollid as DebitScrollid ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append("  inner join AccountType at ")
                    sql.Append(" on a.actype  = at.Code ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  = " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) tab2) tab3 ")
                End If

            ElseIf Type = 2 Then '' Reversal case
                ' Type 2 (reversal): legs on AcNo get Debit* names for account, cheque, dates,
                ' amount and particulars, but Credit* names for voucher type, batch and scroll.
                ' The other leg gets the opposite prefixes. The AcNo side has no row limit, so
                ' several AcNo legs produce several output rows.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                    sql.Append(" select * from ( ")
                    sql.Append(" select * from ( ")

                    ' Unlike the other side, this subquery does not join AccountType, so an AcNo
                    ' account whose type has no AccountType row still qualifies.
                    sql.Append(" SELECT  d.Acno as DebitAcNo, ")
                    sql.Append(" d.ChequeNumber as DebitChqNo, ")
                    sql.Append(" d.ChequeDate as DebitChqDate, ")
                    sql.Append(" d.TrnDate as DebitTrnDate, ")
                    sql.Append(" d.Amount as DebitAmount ,d.Particulars as DebitParticulars ,d.VoucherType as CreditVoucherType,d.TdBatchNumber as CreditTdBatchNumber ,d.Scrollid as CreditScrollid  ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  = " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) tab1) tab4 ")
                    sql.Append(" cross join ")

                    ' Other side for a reversal: a single leg of another account with its own
                    ' amount, not a summed total.
                    sql.Append(" (select * from ( ")
                    sql.Append(" select * from (SELECT ")
                    sql.Append(" d.acNo as CreditAcNo,d.ChequeNumber as CreditChqNo ,d.ChequeDate ")
                    sql.Append(" as CreditChqDate,d.TrnDate as CreditTrnDate, ")
                    sql.Append(" d.Amount as CreditAmount ,d.Particulars as CreditParticulars , d.VoucherType as DebitVoucherType,d.TdBatchNumber as DebitTdBatchNumber ,d.Scrollid as DebitScrollid ")
                    sql.Append("  ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append(" inner join AccountType at ")
                    sql.Append(" on a.actype  = at.Code ")
                    ' rownum < 2 limits only this side to one row; the AcNo side above stays
                    ' unlimited.
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  <> " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) where rownum < 2 )tab2) tab3 ")
                Else
                    sql.Append(" select * from ( ")
                    sql.Append(" select * from ( ")

                    sql.Append(" SELECT  d.Acno as DebitAcNo, ")
                    sql.Append(" d.ChequeNumber as DebitChqNo, ")
                    sql.Append(" d.ChequeDate as DebitChqDate, ")
                    sql.Append(" d.TrnDate as DebitTrnDate, ")
                    sql.Append(" d.Amount as DebitAmount ,d.Particulars as DebitParticulars ,d.VoucherType as CreditVoucherType,d.TdBatchNumber as CreditTdBatchNumber ,d.Scrollid as CreditScrollid  ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  = " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) tab1) tab4 ")
                    sql.Append(" cross join ")

                    sql.Append(" (select * from ( ")
                    ' TOP 1 picks one leg of another account, mirroring rownum < 2 on Oracle.
                    sql.Append(" SELECT top 1  ")
                    sql.Append(" d.acNo as CreditAcNo,d.ChequeNumber as CreditChqNo ,d.ChequeDate ")
                    sql.Append(" as CreditChqDate,d.TrnDate as CreditTrnDate, ")
                    sql.Append(" d.Amount as CreditAmount ,d.Particulars as CreditParticulars , d.VoucherType as DebitVoucherType,d.TdBatchNumber as DebitTdBatchNumber ,d.Scrollid as DebitScrollid ")
                    sql.Append("  ")
                    sql.Append(" FROM " & strTablename & " d ")
                    sql.Append(" inner join Accounts a ")
                    sql.Append(" on a.acno = d.acno ")
                    sql.Append(" inner join AccountType at ")
                    sql.Append(" on a.actype  = at.Code ")
                    sql.Append(" where d.TDBatchNumber  = " & TDBatchNo & " and d.ScrollID = " & scrollId & " and d.acno  <> " & AcNo & " and " + GetIsNullForSQL() + "(d.status,0) = 0 and " + GetIsNullForSQL() + "(d.Authorised,0) =1) tab2) tab3 ")
                End If
            End If
            ' For a Type other than 1 or 2, sql is still empty when it reaches this call.
            dtableReportData = OpenDataTable(sql.ToString, "", True)
            Return dtableReportData
        Catch ex As Exception
            ' The error is wrapped with the method name and module, then rethrown, so the caller
            ' never receives a partial table.
            Throw LANVOVEXError(ex, "GetRecordForDividendAndSocietyPRTRecord", g_modName, True)

        Finally
            ' Clearing the locals here does not affect the caller, because Return has already
            ' passed the table reference out.
            dtableReportData = Nothing
            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when TrnDividendDtl has at least one row for this batch and scroll whose DrAcNo
    ''' is AcNo. Only the row count is used, not the row contents.
    ''' </summary>
    Public Function CheckVoucherForDividend(ByVal AcNo As Long, ByVal TdBatchNo As Long, ByVal ScrollId As Long) As Boolean
        Dim dtbData As DataTable
        Try
            dtbData = New DataTable
            ' This overload receives the freshly created table as an argument; only the returned
            ' table's row count is checked.
            dtbData = OpenDataTable("Select * From TrnDividendDtl where TdBatchNumber = " & TdBatchNo & " and Scrollid = " & ScrollId & " and DrAcNo = " & AcNo & "", dtbData, "", True)
            If dtbData.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckVoucherForDividend", g_modName, True)
        Finally
            ' Clearing the local reference in Finally runs after the Boolean is decided and does
            ' not change the result.
            dtbData = Nothing
        End Try
    End Function

    'Get Locker Data
    Public Function GetLockerView(Optional ByVal WithOutLockerType As Integer = 0, Optional ByVal BranchCode As Long = 0) As DataTable
        ' Counts lockers per branch by status, joining BranchMaster for the branch name. Branches
        ' with no lockers, or whose code has no BranchMaster row, do not appear.
        Dim dtGetLocker As DataTable = Nothing
        Dim strSQL As String
        Dim BranchWise As String = ""
        ' A BranchCode of 0 (the default) adds no filter, so every branch is reported. Any other
        ' value is appended to the WHERE clause of the outer query.
        If BranchCode <> 0 Then
            BranchWise = " and tab.BranchCode = " & BranchCode & " "
        End If
        Try
            ' WithOutLockerType 0 gives one row per branch. Any other value also groups and orders
            ' by locker type and adds a LockerType column.
            If WithOutLockerType = 0 Then
                ' Each locker adds 1 to exactly one of the five counts: null or 0 is Vacant, 1
                ' Alloted, 2 Surrendered, 7 Freezed, above 7 Other. Statuses 3 to 6 and negatives
                ' fall in none of them, so DetTotal leaves them out. For example, statuses 0, 0,
                ' 1, 7 and 4 give Vacant 2, Alloted 1, Freezed 1 and DetTotal 4.
                strSQL = "SElect tab.BranchCode,br.Name as BranchName , " & _
                    " sum(tab.Vacant) as Vacant, " & _
                    " sum(tab.Alloted) as Alloted," & _
                    " sum(tab.Surrendered) as Surrendered, " & _
                    " sum(tab.Freezed) as Freezed,sum(tab.Other) as Other,(sum(tab.Vacant) + sum(tab.Alloted)  + sum(tab.Freezed) + sum(tab.Surrendered) + sum(tab.Other)) as DetTotal  " & _
                    " from  ( " & _
                    " select branchcode,lockertype, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 0  then 1 else 0 end) as Vacant, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 1  then 1 else 0 end) as Alloted,  " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 2  then 1 else 0 end) as Surrendered, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 7  then 1 else 0 end) as Freezed, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) > 7  then 1 else 0 end) as Other " & _
                    " from locker  " & _
                    " ) tab ,BranchMaster br " & _
                    " where tab.branchcode = br.code " & _
                    BranchWise & _
                    "  group by tab.branchcode,br.Name " & _
                    " order by tab.branchcode "
            Else
                ' Same status mapping as the branch-only query, with locker type added to the
                ' select, group and order lists. Each row therefore counts one locker type within
                ' one branch.
                strSQL = "SElect tab.BranchCode,br.Name as BranchName ,tab.LockerType , " & _
                    " sum(tab.Vacant) as Vacant, " & _
                    " sum(tab.Alloted) as Alloted," & _
                    " sum(tab.Surrendered) as Surrendered, " & _
                    " sum(tab.Freezed) as Freezed,sum(tab.Other) as Other ,(sum(tab.Vacant) + sum(tab.Alloted)  + sum(tab.Freezed)  + sum(tab.Surrendered) + sum(tab.Other)) as DetTotal  " & _
                    " from  ( " & _
                    " select branchcode,lockertype, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 0  then 1 else 0 end) as Vacant, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 1  then 1 else 0 end) as Alloted,  " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 2  then 1 else 0 end) as Surrendered, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) = 7  then 1 else 0 end) as Freezed, " & _
                    " (case when  " & GetIsNullForSQL() & "(status,0) > 7  then 1 else 0 end) as Other " & _
                    " from locker  " & _
                    " ) tab ,BranchMaster br " & _
                    " where tab.branchcode = br.code " & _
                    BranchWise & _
                    "  group by tab.branchcode,br.Name ,tab.lockertype " & _
                    " order by tab.branchcode ,tab.lockertype "
            End If

            ' The second argument names the resulting table. Any failure here is wrapped and
            ' rethrown by the Catch below.
            dtGetLocker = OpenDataTable(strSQL, "GetLockerView", True)
            Return dtGetLocker
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerView", g_modName, True)
        End Try
    End Function

#End Region

End Class
