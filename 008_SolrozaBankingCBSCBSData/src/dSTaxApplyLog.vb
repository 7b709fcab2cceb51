' Keeps the STaxApplyLog rows that record tax charges raised against a reference transaction,
' identified by branch, reference number and date. Each method builds SQL text, choosing Oracle or
' non-Oracle syntax where they differ, and runs it through ExecuteQuery or OpenDataTable. Any
' error is rethrown via LANVOVEXError with the method name. In the day-end path,
' MarkPLAutoInStaxLog fills plrefno, the two GetRsForDayEndVoucherGeneration methods read the open
' rows, UpdateDailyTransactionForServiceTaxCharges lowers amounts and balances, and
' MarkStatusVoucherGenerated sets status 2. Because the selects and balance updates skip status 2
' and 9, a row stops being picked up once a marking method gives it either status.
Option Explicit On

Imports Solroza.Banking.CBS.CBSDatabase
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Text


Public Class dSTaxApplyLog
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError by every method, so a rethrown error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSTaxApplyLog"
    ''' <summary>
    ''' Used as the name of every returned DataTable and as the key for dbHelper.GetFieldNames.
    ''' </summary>
    Protected Const TableName As String = "STaxApplyLog"

    ''' <summary>
    ''' Removes every log row for one reference number and date in one branch, whatever its tax
    ''' code, and returns True once the statement has run.
    ''' </summary>
    Public Function DeleteRecordsByRefNo_Date(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object) As Boolean
        Try
            ' The branch always filters here, so 0 or 9999 only match rows stored with that exact
            ' branch code.
            Dim sQry As String = "delete from STaxApplyLog where branchcode=" & pBranchId & " and refno=" & pRefNo & " and refdate='" & GetDateStringForSQL(pRefDate, False) & "'"
            ExecuteQuery(sQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecordsByRefNo_Date", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Like DeleteRecordsByRefNo_Date but restricted to one tax code.
    ''' </summary>
    Public Function DeleteRecordsByRefNo_Date_TaxCode(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object, ByVal pTaxCode As Short) As Boolean
        Try
            Dim sQry As String
            ' Only 9999 drops the branch condition. A branch of 0 still filters on branchcode=0,
            ' unlike the marking methods below, which treat 0 the same as 9999.
            If pBranchId <> 9999 Then
                sQry = "delete from STaxApplyLog where branchcode=" & pBranchId & " and refno=" & pRefNo & " and refdate='" & GetDateStringForSQL(pRefDate, False) & "' and taxcode=" & pTaxCode
            Else
                sQry = "delete from STaxApplyLog where refno=" & pRefNo & " and refdate='" & GetDateStringForSQL(pRefDate, False) & "' and taxcode=" & pTaxCode
            End If
            ExecuteQuery(sQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecordsByRefNo_Date_TaxCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status 2 on the date's rows that are not status 9, splitting them by whether PlRefNo is
    ''' set, so the flag should match the one used for the preceding GetRsForDayEndVoucherGeneration
    ''' call.
    ''' </summary>
    Public Function MarkStatusVoucherGenerated(ByVal pBranchId As Integer, ByVal pRefDate As Object, Optional ByVal pCheckPlRefNo As Boolean = False) As Boolean
        Try
            Dim sQry As String
            ' A null status or PlRefNo counts as 0 here, so rows with a null status are marked
            ' too. The selects use a plain "status not in (2,9)", which does not return
            ' null-status rows.
            If pCheckPlRefNo = True Then
                sQry = "update STaxApplyLog set status=2 where refdate='" & GetDateStringForSQL(pRefDate, False) & "' and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(PlRefNo,0)  <> 0"
            Else
                sQry = "update STaxApplyLog set status=2 where refdate='" & GetDateStringForSQL(pRefDate, False) & "' and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(PlRefNo,0)  = 0"
            End If
            ' A branch of 0 or 9999 leaves the branch condition off, so every branch's rows for
            ' the date are updated.
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sQry &= " and branchcode=" & pBranchId
            End If
            ExecuteQuery(sQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatusVoucherGenerated", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status 9 on the date's log rows whose refno equals the auto of a dailytransactions row
    ''' in the same branch that has status 1.
    ''' </summary>
    Public Function MarkDelStatusForDeletedVchInDaily(ByVal pBranchId As Integer, ByVal pRefDate As Object) As Boolean
        Try
            Dim sQry As String
            Dim pRefDt As String
            pRefDt = GetDateStringForSQL(pRefDate, False)
            ' The subquery is correlated on branchcode and does not filter dailytransactions by
            ' date. Rows already at 2 or 9, and rows with a null status, are left as they are.
            sQry = "Update staxapplylog set status=9 where refno in (select auto from dailytransactions where status=1 and branchcode=staxapplylog.branchcode)" & _
                   " and refdate='" & pRefDt & "' and status not in (2,9)"
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sQry &= " and branchcode=" & pBranchId
            End If
            ExecuteQuery(sQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDelStatusForDeletedVchInDaily", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns one row per branch, ledger code and placno, with the summed charges in totchg,
    ''' covering open rows (status not 2 or 9) with a nonzero ledger code for the date.
    ''' </summary>
    Public Function GetRsForDayEndVoucherGeneration(ByVal pBranchId As Integer, ByVal pRefDate As Object, Optional ByVal pCheckPlRefNo As Boolean = False) As DataTable
        Try
            Dim sQry As String
            ' The sum is taken before the null check, so a group whose charges are all null gives
            ' totchg 0. For example, charges 5 and 7.5 in the same group give one row with totchg
            ' 12.5.
            sQry = "select branchcode," & GetIsNullForSQL() & "(sum(charges),0) as totchg,ledgercode,placno from staxapplylog where refdate='" & GetDateStringForSQL(pRefDate, False) & "' and " & _
                    "status not in (2,9)  and " & GetIsNullForSQL() & "(ledgercode,0) > 0 "
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sQry &= " and branchcode=" & pBranchId
            End If

            ' True keeps only rows already linked to a transaction through PlrefNo. False keeps
            ' only the unlinked rows, with null counting as unlinked.
            If pCheckPlRefNo = True Then
                sQry &= " and " & GetIsNullForSQL() & "(PlrefNo,0) <> 0 "
            Else
                sQry &= " and " & GetIsNullForSQL() & "(PlrefNo,0) = 0 "
            End If

            ' Grouping keys match the selected non-aggregate columns, so each key combination
            ' comes back once.
            sQry &= " group by branchcode,ledgercode,placno"
            Return OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForDayEndVoucherGeneration", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same filters as GetRsForDayEndVoucherGeneration, but returns each log row on its own with
    ''' RefNo and Auto. The charges column keeps the alias totchg, so callers read the amount under
    ''' the same name in either shape.
    ''' </summary>
    Public Function GetRsForDayEndVoucherGenerationNew(ByVal pBranchId As Integer, ByVal pRefDate As Object, Optional ByVal pCheckPlRefNo As Boolean = False) As DataTable
        Try
            Dim sQry As String
            sQry = "select branchcode," & GetIsNullForSQL() & "(charges,0) as totchg,ledgercode,placno,RefNo,Auto from staxapplylog where refdate='" & GetDateStringForSQL(pRefDate, False) & "' and " & _
                    "status not in (2,9)  and " & GetIsNullForSQL() & "(ledgercode,0) > 0 "
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sQry &= " and branchcode=" & pBranchId
            End If

            If pCheckPlRefNo = True Then
                sQry &= " and " & GetIsNullForSQL() & "(PlrefNo,0) <> 0 "
            Else
                sQry &= " and " & GetIsNullForSQL() & "(PlrefNo,0) = 0 "
            End If

            ' Sorting on the former grouping keys keeps each branch/ledger/placno group together,
            ' so a caller can total or act per group while walking the rows.
            sQry &= " order by branchcode,ledgercode,placno"
            Return OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForDayEndVoucherGenerationNew", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists every column of the branch's log rows for one date, sorted by auto.
    ''' </summary>
    Public Function GetListByRefDate_No(ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer) As DataTable
        Try
            Dim sQry As String
            sQry = "select " & dbHelper.GetFieldNames(TableName) & " from staxapplylog where branchcode=" & pBranchId & " and refdate='" & GetDateStringForSQL(pRefDate, False) & "'"
            ' A reference number of 0 or below drops the refno condition and returns all rows for
            ' the branch and date.
            If pRefNo > 0 Then
                sQry &= " and refno=" & pRefNo
            End If
            sQry &= " order by auto"
            Return OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByRefDate_No", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fetches one row by branch and auto. If sQuery is supplied, that text runs instead and
    ''' pBranchId and pAuto are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQry As String
            ' IsNothing tests whether the optional argument was passed. An empty string is not
            ' Nothing and would be run as the query.
            If IsNothing(sQuery) = True Then
                sQry = "Select " & dbHelper.GetFieldNames(TableName) & " from STaxApplyLog where BranchCode=" & pBranchId & " and Auto=" & pAuto
            Else
                sQry = sQuery
            End If

            Return OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Gives each newly added row an auto number within its branch, then writes every pending
    ''' insert, update and delete in the table through UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim row As DataRow
            ' Created fresh on each call and shared across the loop, keyed by branch code.
            ' NextNumberInSave gets it with a callback that asks the database for that branch's
            ' next number.
            Dim lastAuto As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each row In rs.Rows
                ' Rows that are modified, deleted or unchanged keep their existing auto. Only rows
                ' in the Added state receive a number.
                If row.RowState = DataRowState.Added Then
                    Dim br As Integer = CInt(row("BranchCode"))
                    ' The branch is read into a local first, so the lambda reads that row's
                    ' branch.
                    row("auto") = NextNumberInSave(lastAuto, br, Function() GetNextSTaxAuto(br))
                End If
            Next
            ' The return value and any failure come from UpdateDataTable. Failures are wrapped
            ' like the others.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the highest auto stored for the branch.
    ''' </summary>
    Private Function GetNextSTaxAuto(ByVal pBranchId As Integer) As Integer
        Try
            Dim sQry As String
            ' With no rows for the branch, MAX gives NULL, which the next step turns into 1. For
            ' example, a highest auto of 41 gives 42.
            sQry = "select max(AUTO)+ 1 as NewValue from staxapplylog where BranchCode = " & pBranchId
            Dim rsAvl As DataTable = OpenDataTable(sQry, TableName, True)

            If rsAvl.Rows.Count > 0 Then
                ' IIf evaluates both arms and returns Object, which is converted to Integer on
                ' return.
                Return IIf(IsDBNull(rsAvl.Rows(0).Item(0)) = True, 1, rsAvl.Rows(0).Item(0))
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSTaxAuto", gModuleName, True)
        End Try
    End Function

    'Mark PLAuto in Staxlog where Single Staxtrn exists
    Public Function MarkPLAutoInStaxLog() As Boolean
        Try
            Dim sQry As String
            ' Oracle has no UPDATE ... FROM, so plrefno is set through a correlated subquery. The
            ' same subquery is repeated under WHERE EXISTS so rows without a match keep their
            ' plrefno instead of being set to null.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' For each status-0 log row, finds its reference transaction by refno/auto, date
                ' and branch, then finds another transaction in the same tdbatchnumber matching
                ' Type 15, crdr below 4, actype 2 and systemgenerated 1. It stores that
                ' transaction's auto in plrefno when it differs, across all branches.
                sQry = " update staxapplylog s set s.plrefno  = (select b.Auto from " & _
                    " (select a.auto  as MainAuto,a.refno,d.* from dailytransactions d," & _
                    " (select s.Auto, d.tdbatchnumber,s.refNo,s.refdate,s.BranchCode from staxapplylog s, dailytransactions d  where s.refno = d.auto and s.refdate = d.trndate " & _
                    " and d.branchcode = s.branchcode ) a " & _
                    " where(Type = 15 And crdr < 4 And actype = 2 And systemgenerated = 1)" & _
                    " and d.tdbatchnumber =a.tdbatchnumber " & _
                    " and d.auto <> a.refno) b" & _
                    " where(s.auto = b.mainauto And s.status = 0 And NVL(s.plrefno, 0) <> b.auto and b.branchcode = s.branchcode ))" & _
                    " where exists (select b.Auto from " & _
                    " (select a.auto  as MainAuto,a.refno,d.* from dailytransactions d," & _
                    " (select s.Auto, d.tdbatchnumber,s.refNo,s.refdate,s.BranchCode from staxapplylog s, dailytransactions d  where s.refno = d.auto and s.refdate = d.trndate " & _
                    " and d.branchcode = s.branchcode ) a " & _
                    " where(Type = 15 And crdr < 4 And actype = 2 And systemgenerated = 1)" & _
                    " and d.tdbatchnumber =a.tdbatchnumber " & _
                    " and d.auto <> a.refno) b" & _
                    " where(s.auto = b.mainauto And s.status = 0 And NVL(s.plrefno, 0) <> b.auto and b.branchcode = s.branchcode )) "
            Else
                ' The non-Oracle form joins the same derived table b and applies the same
                ' conditions, using UPDATE ... FROM and isnull.
                sQry = " update staxapplylog set plrefno  = b.Auto from staxapplylog s, " & _
                    " (select a.auto  as MainAuto,a.refno,d.* from dailytransactions d," & _
                    " (select s.Auto, d.tdbatchnumber,s.refNo,s.refdate,s.BranchCode from staxapplylog s, dailytransactions d  where s.refno = d.auto and s.refdate = d.trndate " & _
                    " and d.branchcode = s.branchcode ) a " & _
                    " where(Type = 15 And crdr < 4 And actype = 2 And systemgenerated = 1)" & _
                    " and d.tdbatchnumber =a.tdbatchnumber " & _
                    " and d.auto <> a.refno) b" & _
                    " where(s.auto = b.mainauto And s.status = 0 And isnull(s.plrefno, 0) <> b.auto and b.branchcode = s.branchcode )"
            End If


            ExecuteQuery(sQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPLAutoInStaxLog", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' For open log rows of one reference number and date that have a ledger code and are linked
    ''' through plRefno to a transaction on PL account pPlACNo, this subtracts the rounded charges
    ''' from that transaction and then from the account's branch and general balances.
    ''' </summary>
    Public Function UpdateDailyTransactionForServiceTaxCharges(ByVal pBranchId As Integer, ByVal pPlACNo As Double, ByVal pRefDate As Object, ByVal mRefNo As Integer) As Boolean
        Try
            Dim sQry As String

            Dim tmpStr As New StringBuilder
            ' Both branches run the same three updates in the same order: dailytransactions,
            ' BranchGLPL, then GLPL. Oracle matches the target row by rowid because it has no
            ' UPDATE ... FROM.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Charges are rounded to 2 places before subtracting. For example, charges 12.345
                ' on an amount of 1000 leave 987.65, and an ActualCharge of 0 stays 0 and is not
                ' made negative.
                sQry = " update dailytransactions t set (Amount,ActualCharge,currencyAmount) = " & _
                    " (select d.amount-round(nvl(s.charges,0),2),case when d.ActualCharge = 0 then 0 else d.ActualCharge - round(nvl(s.charges,0),2) end ,d.currencyAmount - round(nvl(s.charges,0),2) from staxapplylog s, dailytransactions d where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                    " and d.branchcode =" & pBranchId & _
                    " and s.plRefno=d.auto and s.branchcode = d.branchcode " & _
                    " and NVL(s.ledgercode,0)>0" & _
                    " and s.plAcno = " & pPlACNo & _
                    " and s.status not in(2,9)" & _
                    " and NVL(s.plRefno ,0)<>0" & _
                    " and s.RefNo = " & mRefNo & _
                    " and d.rowid = t.rowid" & _
                    ") " & _
                    " where t.rowid in (select d.rowid from staxapplylog s, dailytransactions d where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                    " and d.branchcode =" & pBranchId & " and s.plRefno=d.auto and s.branchcode = d.branchcode and NVL(s.ledgercode,0)>0" & _
                    " and s.plAcno = " & pPlACNo & " and s.status not in(2,9) and NVL(s.plRefno ,0)<>0 and s.RefNo = " & mRefNo & ")"
                ' Each statement runs separately. If a later one fails, the earlier changes are
                ' not undone here.
                ExecuteQuery(sQry, True, 180)

                ' ClosingBalance of the BranchGLPL row for pPlACNo in the transaction's branch
                ' drops by the same rounded charge.
                sQry = " update BranchGLPL t set ClosingBalance = (select ClosingBalance -round(NVL(s.charges,0),2)  from staxapplylog s, dailytransactions d,BranchGLPL b where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
               " and d.branchcode =" & pBranchId & _
               " and s.plRefno=d.auto and s.branchcode = d.branchcode" & _
               " and NVL(s.ledgercode,0)>0" & _
               " and s.plAcno = " & pPlACNo & _
               " and s.status not in(2,9)" & _
               " and NVL(s.plRefno ,0)<>0" & _
               " and s.RefNo = " & mRefNo & _
               " and b.branchcode = d.branchcode and b.Acno = " & pPlACNo & _
               " and b.rowid = t.rowid" & _
               ")" & _
               " where t.rowid in (select b.rowid from staxapplylog s, dailytransactions d,BranchGLPL b where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
               " and d.branchcode =" & pBranchId & " and s.plRefno=d.auto and s.branchcode = d.branchcode and NVL(s.ledgercode,0)>0" & _
               " and s.plAcno = " & pPlACNo & " and s.status not in(2,9) and NVL(s.plRefno ,0)<>0 and s.RefNo = " & mRefNo & _
               " and b.branchcode = d.branchcode and b.Acno = " & pPlACNo & ")"

                ExecuteQuery(sQry, True, 180)

                ' GLPL is matched on account number only, with no branch, so the account's
                ' Clearbalance row is reduced as well.
                sQry = " update GLPL t set Clearbalance = (select Clearbalance -round(NVL(s.charges,0),2)  from staxapplylog s, dailytransactions d, GLPL b where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                " and d.branchcode =" & pBranchId & _
                " and s.plRefno=d.auto and s.branchcode = d.branchcode" & _
                " and NVL(s.ledgercode,0)>0" & _
                " and s.plAcno = " & pPlACNo & _
                " and s.status not in(2,9)" & _
                " and NVL(s.plRefno ,0)<>0" & _
                " and s.RefNo = " & mRefNo & _
                " and b.Acno = " & pPlACNo & _
                " and b.rowid = t.rowid" & _
                ")" & _
                " where t.rowid in (select b.rowid from staxapplylog s, dailytransactions d, GLPL b where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                " and d.branchcode =" & pBranchId & " and s.plRefno=d.auto and s.branchcode = d.branchcode and NVL(s.ledgercode,0)>0" & _
                " and s.plAcno = " & pPlACNo & " and s.status not in(2,9) and NVL(s.plRefno ,0)<>0 and s.RefNo = " & mRefNo & _
                " and b.Acno = " & pPlACNo & ")"

                ExecuteQuery(sQry, True, 180)

            Else

                ' Nothing here changes the log rows' status, so running this again for the same
                ' rows subtracts the charges a second time until they reach status 2 or 9.
                sQry = " update dailytransactions set Amount = d.amount-round(isnull(s.charges,0),2),ActualCharge = case when d.ActualCharge = 0 then 0 else d.ActualCharge - round(isnull(s.charges,0),2) end ,currencyAmount = d.currencyAmount - round(isnull(s.charges,0),2) " & _
                                " from staxapplylog s, dailytransactions d where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                                " and d.branchcode =" & pBranchId & _
                                " and s.plRefno=d.auto and s.branchcode = d.branchcode" & _
                                " and isnull(s.ledgercode,0)>0" & _
                                " and s.plAcno = " & pPlACNo & _
                                " and s.status not in(2,9)" & _
                                " and isnull(s.plRefno ,0)<>0" & _
                                " and s.RefNo = " & mRefNo
                ExecuteQuery(sQry, True, 180)

                ' Subtracts the same rounded charge from ClosingBalance for the branch and PL
                ' account.
                sQry = " update BranchGLPL set ClosingBalance = ClosingBalance -round(isnull(s.charges,0),2) " & _
                                " from staxapplylog s, dailytransactions d,BranchGLPL b where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                               " and d.branchcode =" & pBranchId & _
                               " and s.plRefno=d.auto and s.branchcode = d.branchcode" & _
                               " and isnull(s.ledgercode,0)>0" & _
                               " and s.plAcno = " & pPlACNo & _
                               " and s.status not in(2,9)" & _
                               " and isnull(s.plRefno ,0)<>0" & _
                               " and s.RefNo = " & mRefNo & _
                               " and b.branchcode = d.branchcode" & _
                               " and b.Acno = " & pPlACNo
                ExecuteQuery(sQry, True, 180)


                ' Subtracts it from Clearbalance, matched on the account number alone.
                sQry = " update GLPL set Clearbalance = Clearbalance -round(isnull(s.charges,0),2) " & _
                " from staxapplylog s, dailytransactions d, GLPL b where refdate = '" & GetDateStringForSQL(pRefDate, False) & "'" & _
                " and d.branchcode =" & pBranchId & _
                " and s.plRefno=d.auto and s.branchcode = d.branchcode" & _
                " and isnull(s.ledgercode,0)>0" & _
                " and s.plAcno = " & pPlACNo & _
                " and s.status not in(2,9)" & _
                " and isnull(s.plRefno ,0)<>0" & _
                " and s.RefNo = " & mRefNo & _
                " and b.Acno = " & pPlACNo
                ExecuteQuery(sQry, True, 180)
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyTransactionForServiceTaxCharges", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Despite its name, this looks up the log row by Auto, branch and date, and returns the scroll
    ''' id, tdbatchnumber, CrDr and Type of the transaction its plrefno points to, with nulls
    ''' returned as 0.
    ''' </summary>
    Public Function GetScrollidAndTDBatchByRefNo(ByVal pBranchId As Integer, ByVal pAuto As Integer, ByVal pRefDate As Object) As DataTable
        Try
            Dim sQry As String
            ' The two forms differ only in NVL versus isnull. A log row with no plrefno, or one
            ' that matches no transaction, gives an empty table.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = "select nvl(d.scrollid,0) as scrollid,nvl(d.tdbatchnumber,0) as tdbatchnumber,nvl(d.CrDr,0) as CrDr,nvl(d.Type,0) as Type from staxapplylog s,dailytransactions d where s.plrefno=d.auto and s.Auto = " & pAuto & " And  s.branchcode =" & pBranchId & " and s.refdate = '" & GetDateStringForSQL(pRefDate, False) & "' and s.branchcode = d.branchcode "
            Else
                sQry = "select isnull(d.scrollid,0) as scrollid,isnull(d.tdbatchnumber,0) as tdbatchnumber,isnull(d.CrDr,0) as CrDr,isnull(d.Type,0) as Type from staxapplylog s,dailytransactions d where s.plrefno=d.auto and s.Auto = " & pAuto & " And  s.branchcode =" & pBranchId & " and s.refdate = '" & GetDateStringForSQL(pRefDate, False) & "' and s.branchcode = d.branchcode "
            End If
            Return OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetScrollidAndTDBatchByRefNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets status 9 on the log rows for one reference number and date that belong to party account
    ''' pAcno. This excludes them from every day-end selection and balance update above.
    ''' </summary>
    Public Function MarkDelStatusForPendingCharges(ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer, ByVal pAcno As Double) As Boolean
        Try
            Dim sQry As String
            Dim pRefDt As String
            pRefDt = GetDateStringForSQL(pRefDate, False)
            ' The party account and reference number always filter, while the branch condition is
            ' added only when the branch is neither 0 nor 9999.
            sQry = "Update staxapplylog set status=9 where refno = " & pRefNo & " and refdate = '" & GetDateStringForSQL(pRefDate, False) & "' and partyacno = " & pAcno
            If pBranchId <> 0 And pBranchId <> 9999 Then
                sQry &= " and branchcode=" & pBranchId
            End If
            ExecuteQuery(sQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDelStatusForPendingCharges", gModuleName, True)
        End Try
    End Function
End Class
