' Reads and maintains STaxReceiveLog rows, which carry charges against a branch, reference number
' and reference date. It also ties those rows to dailytransactions and to the BranchGLPL and GLPL
' balances. Each method builds one or more SQL strings and runs them through ExecuteQuery,
' OpenDataTable or UpdateDataTable; on any exception it throws the result of LANVOVEXError, built
' from the method name and gModuleName. A status column drives the flow: MarkPLAutoInStaxLog fills
' PlRefNo for status-0 rows, the day-end readers and UpdateDailyTransactionForServiceTaxCharges
' pick rows whose status is neither 2 nor 9, and MarkStatusVoucherGenerated and
' MarkDelStatusForDeletedVchInDaily write those two values so the rows drop out of later passes.
' Where PlRefNo matters, a flag selects either the rows with a nonzero PlRefNo or those without
' one, and Oracle gets correlated-subquery forms of the multi-table updates where other databases
' get UPDATE ... FROM.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Every date parameter is turned into a quoted string by GetDateStringForSQL after CDate, so a
''' value that CDate can't convert raises an error that the catch block rethrows.
''' </summary>
Public Class dSTaxReceiveLog
    Inherits DataCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block of this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSTaxReceiveLog"
    ''' <summary>
    ''' Used as the table name for each OpenDataTable result and as the key for the
    ''' dbHelper.GetFieldNames column lists.
    ''' </summary>
    Protected Const TableName As String = "STaxReceiveLog"

    Public Function DeleteRecordsByRefNo_Date(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object) As Boolean
        Try

            ' Removes every log row of one branch for the reference number and date, whatever its
            ' tax code or status.
            Dim sSQL As String = "delete from STaxReceiveLog where branchcode=" & pBranchId & " and refno=" & pRefNo & " and refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "'"
            Call ExecuteQuery(sSQL, True, 180)
            ' The function returns True or throws; it never returns False.
            DeleteRecordsByRefNo_Date = True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteRecordsByRefNo_Date", gModuleName, True)

        End Try

    End Function
    Public Function DeleteRecordsByRefNo_Date_TaxCode(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object, ByVal pTaxCode As Short) As Boolean
        Try
            Dim stsql As String
            ' Only 9999 drops the branch condition here, so rows with that reference number, date
            ' and tax code go in every branch. A branch id of 0 stays in the filter as
            ' branchcode=0, unlike the methods below, which treat both 0 and 9999 as no branch
            ' filter.
            If pBranchId <> 9999 Then
                stsql = "delete from STaxReceiveLog where branchcode=" & pBranchId & " and refno=" & pRefNo & " and refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "' and taxcode=" & pTaxCode
            Else
                stsql = "delete from STaxReceiveLog where refno=" & pRefNo & " and refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "' and taxcode=" & pTaxCode
            End If
            Call ExecuteQuery(stsql, True, 180)
            DeleteRecordsByRefNo_Date_TaxCode = True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteRecordsByRefNo_Date_TaxCode", gModuleName, True)

        End Try

    End Function

    Public Function MarkStatusVoucherGenerated(ByVal pBranchId As Integer, ByVal pRefDate As Object, Optional ByVal pCheckPlRefNo As Boolean = False) As Boolean
        Try
            Dim sSQL As String

            ' True picks rows already linked to a PL entry (PlRefNo nonzero), False picks rows
            ' whose PlRefNo is null or 0. A null status counts as 0, so such rows are updated,
            ' while rows already at 9 keep that value.
            If pCheckPlRefNo Then
                sSQL = "update STaxReceiveLog set status=2 where refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "' and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(PlRefNo,0)  <> 0"
            Else
                sSQL = "update STaxReceiveLog set status=2 where refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "' and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(PlRefNo,0)  = 0"
            End If


            ' Both 0 and 9999 leave out the branch condition, so the update covers that date in
            ' every branch.
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sSQL = sSQL & " and branchcode=" & pBranchId
            End If
            Call ExecuteQuery(sSQL, True, 180)
            MarkStatusVoucherGenerated = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatusVoucherGenerated", gModuleName, True)
        End Try
    End Function
    Public Function MarkDelStatusForDeletedVchInDaily(ByVal pBranchId As Integer, ByVal pRefDate As Object) As Boolean
        Try
            Dim mRefdate As String = GetDateStringForSQL(CDate(pRefDate), False)
            Dim sSql As String
            ' The correlated subquery matches refno to the Auto of a dailytransactions row with
            ' status 1 in the same branch as the log row; the date is not compared with trndate.
            ' Rows already at 2 or 9 are left alone, and since status is compared without a null
            ' default, rows whose status is null don't match either.
            sSql = "Update STaxReceiveLog set status=9 where refno in (select auto from dailytransactions where status=1 and branchcode=STaxReceiveLog.branchcode) and refdate='" & mRefdate & "' and status not in (2,9)"
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sSql = sSql & " and branchcode=" & pBranchId
            End If
            Call ExecuteQuery(sSql, True, 180)
            MarkDelStatusForDeletedVchInDaily = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDelStatusForDeletedVchInDaily", gModuleName, True)
        End Try
    End Function
    Public Function GetRsForDayEndVoucherGeneration(ByVal pBranchId As Integer, ByVal pRefDate As Object, Optional ByVal pCheckPlRefNo As Boolean = False) As DataTable
        Try
            Dim sSQL As String
            ' Sums charges per branch, ledger code and placno, keeping only rows with a positive
            ' ledgercode. SUM skips null charges and an all-null group yields 0, so charges of 10,
            ' 5.5 and null give totchg 15.5.
            sSQL = "select branchcode," & GetIsNullForSQL() & "(sum(charges),0) as totchg,ledgercode,placno from STaxReceiveLog " & _
            "where refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "' and status not in (2,9)  and " & GetIsNullForSQL() & "(ledgercode,0) > 0 "

            If pBranchId <> 0 And pBranchId <> 9999 Then
                sSQL = sSQL & " and branchcode=" & pBranchId
            End If

            ' Same PlRefNo split as MarkStatusVoucherGenerated with the same flag; that method has
            ' no ledgercode condition, so it also marks rows this query leaves out.
            If pCheckPlRefNo Then
                sSQL = sSQL & " and " & GetIsNullForSQL() & "(PlrefNo,0) <> 0 "
            Else
                sSQL = sSQL & " and " & GetIsNullForSQL() & "(PlrefNo,0) = 0 "
            End If

            sSQL = sSQL & " group by branchcode,ledgercode,placno"
            GetRsForDayEndVoucherGeneration = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForDayEndVoucherGeneration", gModuleName, True)
        End Try
    End Function
    Public Function GetRsForDayEndVoucherGenerationNew(ByVal pBranchId As Integer, ByVal pRefDate As Object, Optional ByVal pCheckPlRefNo As Boolean = False) As DataTable
        Try
            Dim sSQL As String
            ' Returns one row per log entry instead of group sums, with a null charge shown as 0
            ' and RefNo and Auto kept so each entry can be traced back.
            sSQL = "select branchcode," & GetIsNullForSQL() & "(charges,0) as totchg,ledgercode,placno,RefNo,Auto from STaxReceiveLog " & _
            "where refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "' and status not in (2,9)  and " & GetIsNullForSQL() & "(ledgercode,0) > 0 "

            If pBranchId <> 0 And pBranchId <> 9999 Then
                sSQL = sSQL & " and branchcode=" & pBranchId
            End If

            If pCheckPlRefNo Then
                sSQL = sSQL & " and " & GetIsNullForSQL() & "(PlrefNo,0) <> 0 "
            Else
                sSQL = sSQL & " and " & GetIsNullForSQL() & "(PlrefNo,0) = 0 "
            End If

            ' Ordering by the grouping columns of GetRsForDayEndVoucherGeneration puts the rows
            ' that method would sum together next to each other.
            sSQL = sSQL & " order by branchcode,ledgercode,placno"
            GetRsForDayEndVoucherGenerationNew = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForDayEndVoucherGenerationNew", gModuleName, True)
        End Try
    End Function


    Public Function GetListByRefDate_No(ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer) As DataTable
        Try

            Dim sSQL As String = "select " & dbHelper.GetFieldNames(TableName) & " from STaxReceiveLog where branchcode=" & pBranchId & " and refdate='" & GetDateStringForSQL(CDate(pRefDate), False) & "'"
            ' A pRefNo of 0 or below lists every log row of the branch on that date, returned in
            ' Auto order.
            If pRefNo > 0 Then
                sSQL = sSQL & " and refno=" & pRefNo
            End If
            sSQL = sSQL & " order by auto"
            GetListByRefDate_No = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetListByRefDate_No", gModuleName, True)

        End Try
    End Function

    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSQL As String

            ' A supplied sQuery replaces the whole statement and is run as given, so pBranchId and
            ' pAuto are then ignored. Without it the row is found by branch and Auto, giving an
            ' empty table when none exists.
            If IsNothing(sQuery) Then

                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from STaxReceiveLog" & " where BranchCode=" & pBranchId & " and Auto=" & pAuto

            Else

                sSQL = CStr(sQuery)

            End If

            GetRecord = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim r As DataRow
            ' Created on each call, so keys remembered for a branch don't carry over from one save
            ' to the next.
            Dim mLastAuto As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each r In rs.Rows
                ' Only added rows get a new key, so modified rows keep their Auto. The first key of
                ' a branch is read from saved rows; later added rows of that branch follow on.
                If r.RowState = DataRowState.Added Then
                    Dim mBranch As Integer = CInt(r!BranchCode)
                    r!auto = NextNumberInSave(mLastAuto, mBranch, Function() GetNextSTaxAuto(mBranch))
                End If
            Next
            ' The result of UpdateDataTable is returned as is, not a fixed True; modified and
            ' deleted rows are saved with the Auto they already have.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Private Function GetNextSTaxAuto(ByVal pBranchId As Integer) As Integer
        Try
            Dim sSql As String
            Dim mstax As DataTable
            ' MAX over no rows is null, so a branch's first row gets 1; otherwise the highest Auto
            ' plus one follows, e.g. 41 gives 42.
            sSql = "select max(AUTO)+ 1 as NewValue from STaxReceiveLog where BranchCode = " & pBranchId
            mstax = OpenDataTable(sSql, TableName, True)
            If mstax.Rows.Count > 0 Then
                GetNextSTaxAuto = CInt(IIf(IsDBNull(mstax.Rows(0).Item(0)), 1, mstax.Rows(0).Item(0)))
            Else
                ' An aggregate without GROUP BY yields one row, so this path is taken only if
                ' OpenDataTable returns no rows.
                GetNextSTaxAuto = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSTaxAuto", gModuleName, True)
        End Try
    End Function
    Public Function MarkPLAutoInStaxLog() As Boolean
        Try
            Dim mSql As String
            ' Runs over all branches and dates. For each status-0 log row it finds the
            ' dailytransactions row that its refno and refdate point to, then another row in the
            ' same tdbatchnumber and branch with Type 15, crdr below 4, actype 2 and
            ' systemgenerated 1. It stores that row's Auto in plrefno when the stored value
            ' differs.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The SET subquery and the EXISTS subquery have the same text, so only log rows
                ' with a match are updated and no plrefno is set to null. The SET subquery must
                ' yield a single Auto for each log row, or Oracle rejects the statement.
                mSql = " update STaxReceiveLog s set s.plrefno" & " " & " = (select b.Auto" & " " & "from " & " " & "(select a.auto " & " " & "as MainAuto,a.refno,d.* from dailytransactions d, (select s.Auto, d.tdbatchnumber,s.refNo,s.refdate,s.BranchCode" & " " & "from STaxReceiveLog s, dailytransactions d " & " " & "where s.refno = d.auto and s.refdate = d.trndate " & " " & "and d.branchcode = s.branchcode ) a " & " " & "where(Type = 15 And crdr < 4 And actype = 2 And systemgenerated = 1) and d.tdbatchnumber =a.tdbatchnumber " & " " & "and d.auto <> a.refno) b where(s.auto = b.mainauto And s.status = 0 And NVL(s.plrefno, 0) <> b.auto and b.branchcode = s.branchcode )) " & _
                   "where exists (select b.Auto" & " " & "from " & " " & "(select a.auto " & " " & "as MainAuto,a.refno,d.* from dailytransactions d, (select s.Auto, d.tdbatchnumber,s.refNo,s.refdate,s.BranchCode" & " " & "from STaxReceiveLog s, dailytransactions d " & " " & "where s.refno = d.auto and s.refdate = d.trndate " & " " & "and d.branchcode = s.branchcode ) a " & " " & "where(Type = 15 And crdr < 4 And actype = 2 And systemgenerated = 1) and d.tdbatchnumber =a.tdbatchnumber " & " " & "and d.auto <> a.refno) b where(s.auto = b.mainauto And s.status = 0 And NVL(s.plrefno, 0) <> b.auto and b.branchcode = s.branchcode )) "
            Else
                ' UPDATE ... FROM joins the log, as s, to the same derived table, so log rows
                ' without a match are untouched.
                mSql = " update STaxReceiveLog set plrefno" & " " & " = b.Auto" & " " & "from STaxReceiveLog s, " & " " & "(select a.auto " & " " & "as MainAuto,a.refno,d.* from dailytransactions d, (select s.Auto, d.tdbatchnumber,s.refNo,s.refdate,s.BranchCode" & " " & "from STaxReceiveLog s, dailytransactions d " & " " & "where s.refno = d.auto and s.refdate = d.trndate " & " " & "and d.branchcode = s.branchcode ) a " & " " & "where(Type = 15 And crdr < 4 And actype = 2 And systemgenerated = 1) and d.tdbatchnumber =a.tdbatchnumber " & " " & "and d.auto <> a.refno) b where(s.auto = b.mainauto And s.status = 0 And isnull(s.plrefno, 0) <> b.auto and b.branchcode = s.branchcode )"
            End If
            ExecuteQuery(mSql, True, 180)
            MarkPLAutoInStaxLog = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPLAutoInStaxLog", gModuleName, True)
        End Try
    End Function
    Public Function UpdateDailyTransactionForServiceTaxCharges(ByVal pBranchId As Integer, ByVal pPlACNo As Double, ByVal pRefDate As Object, ByVal mRefNo As Integer) As Boolean
        Try
            Dim msQL As String
            ' Three updates for one branch, date, PL account and reference number each take the
            ' charge, rounded to 2 decimals, off a linked figure. All three use the same log
            ' filter: positive ledgercode, nonzero plRefno, status not 2 or 9.
            If DBType = DataBaseTypeEnum.Oracle Then

                ' Step 1 changes the dailytransactions row that plRefno links to: Amount and
                ' currencyAmount drop by the charge, and so does ActualCharge unless it is 0. For
                ' example, a charge of 12.345 rounds to 12.35 and turns an Amount of 1000 into
                ' 987.65. The EXISTS copy of the filter keeps unmatched rows from being set to
                ' null.
                msQL = " update dailytransactions d set (Amount,ActualCharge,currencyAmount)" & _
                          " = " & _
                          " (select d.amount-round(nvl(s.charges,0),2),case when d.ActualCharge = 0 then 0 else d.ActualCharge - round(nvl(s.charges,0),2) end ,d.currencyAmount - round(nvl(s.charges,0),2)" & _
                          " from STaxReceiveLog s" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode " & _
                          " and NVL(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and NVL(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          ") " & _
                          " where exists (select 1 from STaxReceiveLog s" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode " & _
                          " and NVL(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and NVL(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          ") "
                Call ExecuteQuery(msQL, True, 180)
                ' Step 2 takes the same rounded charge off ClosingBalance of the BranchGLPL row
                ' for pPlACNo in the branch of the linked transaction, which is pBranchId.
                msQL = " update BranchGLPL b set ClosingBalance =" & _
                          " (select b.ClosingBalance -round(NVL(s.charges,0),2) " & _
                          " from STaxReceiveLog s, dailytransactions d" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and NVL(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and NVL(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          " and b.branchcode = d.branchcode" & _
                          " and b.Acno = " & pPlACNo & _
                          ")" & _
                          " where b.Acno = " & pPlACNo & " and exists (select 1 from STaxReceiveLog s, dailytransactions d" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and NVL(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and NVL(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          " and b.branchcode = d.branchcode" & _
                          ")"
                Call ExecuteQuery(msQL, True, 180)

                ' Step 3 takes it off Clearbalance of the GLPL row for pPlACNo; GLPL is matched by
                ' account number only, with no branch condition.
                msQL = " update GLPL b set Clearbalance =" & _
                          " (select b.Clearbalance -round(NVL(s.charges,0),2) " & _
                          " from STaxReceiveLog s, dailytransactions d" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and NVL(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and NVL(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          " and b.Acno = " & pPlACNo & _
                          ")" & _
                          " where b.Acno = " & pPlACNo & " and exists (select 1 from STaxReceiveLog s, dailytransactions d" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and NVL(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and NVL(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          ")"
                Call ExecuteQuery(msQL, True, 180)

            Else

                ' Same three steps written as UPDATE ... FROM joins. None of the statements
                ' changes status, plRefno or charges, so each one finds the same log rows whatever
                ' the order.
                msQL = " update dailytransactions set Amount = d.amount-round(isnull(s.charges,0),2),ActualCharge = case when d.ActualCharge = 0 then 0 else d.ActualCharge - round(isnull(s.charges,0),2) end ,currencyAmount = d.currencyAmount - round(isnull(s.charges,0),2) " & _
                          " from STaxReceiveLog s, dailytransactions d" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and isnull(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and isnull(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo
                Call ExecuteQuery(msQL, True, 180)
                msQL = " update BranchGLPL set ClosingBalance = ClosingBalance -round(isnull(s.charges,0),2) " & _
                          " from STaxReceiveLog s, dailytransactions d,BranchGLPL b" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and isnull(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and isnull(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          " and b.branchcode = d.branchcode" & _
                          " and b.Acno = " & pPlACNo
                Call ExecuteQuery(msQL, True, 180)

                msQL = " update GLPL set Clearbalance = Clearbalance -round(isnull(s.charges,0),2) " & _
                          " from STaxReceiveLog s, dailytransactions d, GLPL b" & _
                          " where refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and d.branchcode =" & pBranchId & _
                          " and s.plRefno=d.auto" & _
                          " and s.branchcode = d.branchcode" & _
                          " and isnull(s.ledgercode,0)>0" & _
                          " and s.plAcno = " & pPlACNo & _
                          " and s.status not in(2,9)" & _
                          " and isnull(s.plRefno ,0)<>0" & _
                          " and s.RefNo = " & mRefNo & _
                          " and b.Acno = " & pPlACNo
                Call ExecuteQuery(msQL, True, 180)

            End If
            ' Nothing here moves the log rows to status 2 or 9, so a second call with the same
            ' arguments subtracts the charges again while those rows keep their status.
            UpdateDailyTransactionForServiceTaxCharges = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyTransactionForServiceTaxCharges", gModuleName, True)
        End Try
    End Function
    Public Function GetScrollidAndTDBatchByRefNo(ByVal pBranchId As Integer, ByVal pAuto As Integer, ByVal pRefDate As Object) As DataTable
        Try
            Dim msQL As String
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Finds the log row by Auto, branch and refdate, not by its reference number. It
                ' returns the scroll id, batch number, CrDr and Type of the dailytransactions row
                ' its plrefno points to, each null shown as 0. The table is empty when the log row
                ' is missing or its plrefno has no matching transaction in that branch.
                msQL = "select nvl(d.scrollid,0) as scrollid,nvl(d.tdbatchnumber,0) as tdbatchnumber,nvl(d.CrDr,0) as CrDr,nvl(d.Type,0) as Type from STaxReceiveLog s,dailytransactions d where s.plrefno=d.auto and s.Auto = " & pAuto & " And  s.branchcode =" & pBranchId & " and s.refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and s.branchcode = d.branchcode "
            Else
                msQL = "select isnull(d.scrollid,0) as scrollid,isnull(d.tdbatchnumber,0) as tdbatchnumber,isnull(d.CrDr,0) as CrDr,isnull(d.Type,0) as Type from STaxReceiveLog s,dailytransactions d where s.plrefno=d.auto and s.Auto = " & pAuto & " And  s.branchcode =" & pBranchId & " and s.refdate = '" & GetDateStringForSQL(CDate(pRefDate), False) & "' and s.branchcode = d.branchcode "
            End If
            GetScrollidAndTDBatchByRefNo = OpenDataTable(msQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetScrollidAndTDBatchByRefNo", gModuleName, True)
        End Try
    End Function
End Class
