' Builds a commitment-charge report for limit accounts, and supplies three small lookups of
' account type codes and the year-end date. GetCommitmentCharges collects, for each qualifying
' account, its limit, drawing power, highest nonzero type-2 rate and the debit interest applied in
' the period into a scratch table. It then adjusts that table for limit and drawing-power changes
' recorded in changehistory. It returns the accounts whose applied interest is below what a given
' utilisation percentage of drawing power would have earned. The blnAvg flag picks between an
' averaging mode that counts months and a per-change mode that splits each account's period into
' day-counted slices. The scratch table, and on Oracle a sequence, are created and dropped within
' one call.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' An account qualifies only when it is basetype 4, not status 9, and within fromacno..toacno.
    ''' It must also appear in all three grouped subqueries: a nonzero type-2 rate from
    ''' intratemaster ending on or after FromDate, debit interest applied within the period, and
    ''' limit rows that are not status 9, have todatint 0, have drawing power above pMaxDrPower and
    ''' have a security code in range. Any exception is rethrown through LANVOVEXError.
    ''' </summary>
    Function GetCommitmentCharges(ByVal FromBranch As Integer, ByVal ToBranch As Integer, _
                                  ByVal FromActype As Integer, ByVal ToActype As Integer, _
                                  ByVal fromacno As Double, ByVal toacno As Double, _
                                  ByVal FromDate As DateTime, ByVal ToDate As DateTime, _
                                  ByVal UtilPer As Double, ByVal pTerminalId As Integer, _
                                  ByVal pUserId As Integer, _
                                  ByVal pMaxDrPower As Decimal, ByVal blnAvg As Boolean, _
                                  ByVal pFromSecurityCode As Integer, ByVal pToSecurityCode As Integer) As DataTable
        Dim sql As String = ""
        Dim rsCC As New DataTable
        Dim strTmp As String = ""
        ' The scratch table name joins the time to the second (12-hour clock), a random number
        ' from 0 to 999 and pTerminalId, so calls at different moments or from different terminals
        ' get different names; Finally drops whatever name is held here.
        Dim tmpTable As String

        Try
            ' Averaging mode keeps one row per account. Column a is 12 when the account was opened
            ' before FromDate, otherwise the months from opening to ToDate. That count is
            ' multiplied by the annual rate and divided by 1200, which is 12 months times 100
            ' percent.
            If blnAvg = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    tmpTable = "tmpCommtChg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & pTerminalId
                    ' On Oracle a real table is built with CREATE TABLE AS, so a leftover table
                    ' with the same name is dropped first.
                    DropTableExist(tmpTable, True)
                    sql = " Create Table " & tmpTable & " as " & _
                          "select Branchcode,Actyp.alphacode as Accounttype, openingdate, " & _
                          "case when openingdate < '" & GetDateStringForSQL(FromDate, False) & _
                    "'  then 12 else Lanvovex_MonthsBetween(openingdate,'" & GetDateStringForSQL(ToDate, False) & "') end as a  " & _
                    ",a.Acno,a.name,m.limit,m.dPower,n.Rate1,o.TotalInt" & _
                    "  "
                Else
                    ' The # prefix makes this a SQL Server local temporary table, and SELECT ...
                    ' INTO creates it from the query's columns. datediff(M, ...) counts month
                    ' boundaries crossed, so an opening on 15 Jan with ToDate 31 Mar gives 2.
                    tmpTable = "#tmpCommtChg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & pTerminalId
                    sql = " select Branchcode,Actyp.alphacode as Accounttype, openingdate, " & _
                         "case when openingdate < '" & FromDate.ToString(SQLDATEFORMAT(False)) & _
                         "'  then 12 else datediff(M,openingdate,'" & ToDate.ToString(SQLDATEFORMAT(False)) & "') end as a  " & _
                         ",a.Acno,a.name,m.limit,m.dPower,n.Rate1,o.TotalInt" & _
                         "   into " & tmpTable
                End If
                ' These are inner joins, so an account missing from n, o or m drops out. n keeps
                ' the highest rate1. o sums drinterest applied from FromDate, or from the later
                ' sanction date, through ToDate. m sums limit amount and drawing power across the
                ' account's limit rows. The account type must match on code and on currency,
                ' compared without regard to case.
                sql = sql & " from accounts a,accounttype Actyp, " & _
                           " (select  Acno,max(rate1) as Rate1 from intratemaster where ratetype = 2 and " & GetIsNullForSQL() & "(rate1,0) <>0 and endingdate >='" & _
                           GetDateStringForSQL(FromDate, False) & "' group by acno) n, " & _
                           " (select a.Acno,sum(drinterest) as TotalInt from intapplieddetails a, limitaccount l  " & _
                           " where  a.acno = l.acno and l.status <> 9 and " & _
                           " a.IntApplyDate >= case when l.SanctionDate >= '" & GetDateStringForSQL(FromDate, False) & "' then l.SanctionDate else '" & _
                           GetDateStringForSQL(FromDate, False) & "' end  and IntTodate<= '" & GetDateStringForSQL(ToDate, False) & "'  " & _
                           " and " & GetIsNullForSQL() & "(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                           " and " & GetIsNullForSQL() & "(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                           " group by a.acno) o, " & _
                           " (select l.Acno,sum(l.amount) as Limit,sum(l.drawingpower) as DPower  from limitaccount l where " & GetIsNullForSQL() & "(l.status,0)<>9   " & _
                           " and " & GetIsNullForSQL() & "(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                           " and " & GetIsNullForSQL() & "(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                           " group by l.acno) m " & _
                           " where a.acno=m.acno and a.acno=n.acno and a.acno =o.acno and  " & _
                           " a.basetype = 4 and a.status <> 9 " & _
                           " and Actyp.code=a.actype and UPPER(Actyp.currencycode)=UPPER(a.currencycode) " & _
                           " and a.acno between " & fromacno & " and " & toacno
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(sql, True, 180)
                Else
                    ExecuteQuery(sql, False, 180)
                End If

                'update dpower of tmpCommtChg,first find out records 
                'which have 235-15 changed after fromdate in changehistory
                'others take dpower from limit table
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Drawing power becomes the average of the new values in changehistory for
                    ' table 235, field 15, recorded on or after FromDate; changes to 80000 and
                    ' 120000 give 100000. NVL keeps the existing dpower for accounts with no such
                    ' change.
                    sql = "update " & tmpTable & " z set z.dpower = NVL((Select c.Limit From (" & _
                          "select c.acno,sum(cast(newvalue as money)) as TotalLmt ,avg(cast (newvalue as Money)) as Limit from changehistory c," & tmpTable & " t where " & _
                          " c.acno=t.acno and tablecode = 235 And fieldcode = 15  and corrdate >='" & _
                          GetDateStringForSQL(FromDate, False) & "' group by c.acno) " & _
                          "c  where z.acno = c.acno), z.dpower)"
                    ExecuteQuery(sql, True, 180)
                Else
                    ' On SQL Server, UPDATE ... FROM with the join only touches accounts that have
                    ' matching change rows, so the others keep the drawing power taken from m.
                    sql = "update " & tmpTable & " set dpower = c.limit from " & tmpTable & " t , (" & _
                          "select c.acno,sum(cast(newvalue as money)) as TotalLmt ,avg(cast (newvalue as Money)) as Limit from changehistory c," & tmpTable & " t where " & _
                          " c.acno=t.acno and tablecode = 235 And fieldcode = 15  and corrdate >='" & _
                          GetDateStringForSQL(FromDate, False) & "' group by c.acno) " & _
                          "c  where(t.acno = c.acno)"
                    ExecuteQuery(sql, False, 180)
                End If

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Same averaging as for drawing power, applied to Limit from field 10 changes.
                    sql = "update " & tmpTable & " z set Limit = NVL((Select c.limit From (" & _
                         "select c.acno,sum(cast(newvalue as money)) as TotalLmt ,avg(cast (newvalue as Money)) as Limit from changehistory c," & tmpTable & " t where " & _
                         " c.acno=t.acno and tablecode = 235 And fieldcode = 10  and corrdate >='" & _
                         GetDateStringForSQL(FromDate, False) & "' group by c.acno) " & _
                         "c  where z.acno = c.acno), z.Limit) "
                    ExecuteQuery(sql, True, 180)
                Else
                    sql = "update " & tmpTable & " set Limit = c.limit from " & tmpTable & " t , (" & _
                         "select c.acno,sum(cast(newvalue as money)) as TotalLmt ,avg(cast (newvalue as Money)) as Limit from changehistory c," & tmpTable & " t where " & _
                         " c.acno=t.acno and tablecode = 235 And fieldcode = 10  and corrdate >='" & _
                         GetDateStringForSQL(FromDate, False) & "' group by c.acno) " & _
                         "c  where(t.acno = c.acno) "
                    ExecuteQuery(sql, False, 180)
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Keeps only accounts whose TotalInt is below MinAmtInt. With dPower 100000,
                    ' UtilPer 60, rate1 12 and 12 months, MinAmtOfInt is 60000 and MinAmtInt is
                    ' 60000*12*12/1200 = 7200, so an account with 5000 applied is returned.
                    sql = "select z.*,z.dPower * " & UtilPer & " /100 as MinAmtOfInt ,(z.dPower * " & UtilPer & " /100 ) * rate1 * " & _
                   "case when z.openingdate < '" & GetDateStringForSQL(FromDate, False) & _
                   "' then 12 else Lanvovex_MonthsBetween(z.openingdate,'" & GetDateStringForSQL(ToDate, False) & _
                   "') end/1200 as MinAmtInt " & _
                   " from " & tmpTable & " z where z.totalInt < " & _
                   " (z.dPower * " & UtilPer & " /100 ) * z.rate1 * case when z.openingdate < '" & GetDateStringForSQL(FromDate, False) & _
                   "' then 12 else Lanvovex_MonthsBetween(z.openingdate,'" & GetDateStringForSQL(ToDate, False) & _
                   "') end/1200 "
                Else
                    ' Same filter and formula on SQL Server, with datediff supplying the month
                    ' count.
                    sql = "select *,dPower * " & UtilPer & " /100 as MinAmtOfInt ,(dPower * " & UtilPer & " /100 ) * rate1 * " & _
                    "case when openingdate < '" & GetDateStringForSQL(FromDate, False) & _
                    "' then 12 else datediff(M,openingdate,'" & GetDateStringForSQL(ToDate, False) & _
                    "') end/1200 as MinAmtInt " & _
                    " from " & tmpTable & " where totalInt < " & _
                    " (dPower * " & UtilPer & " /100 ) * rate1 * case when openingdate < '" & GetDateStringForSQL(FromDate, False) & _
                    "' then 12 else datediff(M,openingdate,'" & GetDateStringForSQL(ToDate, False) & _
                    "')  end/1200 "
                End If
                rsCC = OpenDataTable(sql, "", True)
            Else
                ' Per-change mode. This first fill holds accounts with no drawing-power change
                ' since FromDate, one row each, with stdate FromDate, enddate ToDate and idays 0.
                ' The loop below finalises stdate, enddate and idays.
                If DBType = DataBaseTypeEnum.Oracle Then
                    tmpTable = "tmpCommtChg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & pTerminalId
                    DropTableExist(tmpTable, True)
                    sql = " Create Table " & tmpTable & " as " & _
                          "select Branchcode,Actyp.alphacode as Accounttype, openingdate, " & _
                          "0 as a " & _
                    ",a.Acno,a.name,m.limit,m.dPower,n.Rate1,o.TotalInt,cast('" & GetDateStringForSQL(FromDate, False) & _
                    "' as date) stdate, cast('" & GetDateStringForSQL(ToDate, False) & "' as date) enddate, 0 as idays" & _
                    "  "
                Else
                    tmpTable = "#tmpCommtChg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & pTerminalId
                    sql = " select Branchcode,Actyp.alphacode as Accounttype, openingdate, " & _
                         "0 as a  " & _
                         ",a.Acno,a.name,m.limit,m.dPower,n.Rate1,o.TotalInt, cast('" & FromDate.ToString(SQLDATEFORMAT(False)) & _
                         "' as datetime) stdate, cast('" & ToDate.ToString(SQLDATEFORMAT(False)) & "' as datetime) enddate, 0 as idays" & _
                         "   into " & tmpTable
                End If
                sql = sql & " from accounts a,accounttype Actyp, "
                ' The NOT IN on field 15 changes keeps changed accounts out of this first fill.
                ' Those accounts enter only through the next insert, one row per change.
                sql = sql & " (select  Acno,max(rate1) as Rate1 from intratemaster where ratetype = 2 and " & _
                           GetIsNullForSQL() & "(rate1,0) <>0 and endingdate >='" & _
                           GetDateStringForSQL(FromDate, False) & "' group by acno) n, " & _
                           " (select a.Acno,sum(drinterest) as TotalInt from intapplieddetails a, limitaccount l  " & _
                           " where  a.acno = l.acno and l.status <> 9 and " & _
                           " a.IntApplyDate >= case when l.SanctionDate >= '" & GetDateStringForSQL(FromDate, False) & "' then l.SanctionDate else '" & _
                           GetDateStringForSQL(FromDate, False) & "' end  and IntTodate<= '" & GetDateStringForSQL(ToDate, False) & "'  " & _
                           " and " & GetIsNullForSQL() & "(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                           " and " & GetIsNullForSQL() & "(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                           " group by a.acno) o, " & _
                           " (select l.Acno,sum(l.amount) as Limit,sum(l.drawingpower) as DPower  from limitaccount l where " & GetIsNullForSQL() & "(l.status,0)<>9   " & _
                           " and " & GetIsNullForSQL() & "(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                           " and " & GetIsNullForSQL() & "(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                           " group by l.acno) m " & _
                           " where a.acno=m.acno and a.acno=n.acno and a.acno =o.acno " & _
                           " and Actyp.code=a.actype and UPPER(Actyp.currencycode)=UPPER(a.currencycode) and " & _
                           " a.basetype = 4 and a.status <> 9 " & _
                           " and a.acno between " & fromacno & " and " & toacno & _
                           " and a.acno not in (select acno from changehistory " & _
                            " where tablecode = 235 " & _
                            "And fieldcode = 15 " & _
                            "and corrdate >='" & GetDateStringForSQL(FromDate, False) & "')"
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(sql, True, 180)
                Else
                    ExecuteQuery(sql, False, 180)
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Adds one row per drawing-power change c1 on or after FromDate, with dPower
                    ' set to that change's new value. Limit takes the field 10 change from the
                    ' same batch and corrdate, falling back to m.limit when there is none. enddate
                    ' starts as the change date and stdate as FromDate; the loop rewrites both.
                    sql = " Insert into " & tmpTable & _
                        " select a.Branchcode,Actyp.alphacode as Accounttype, a.openingdate, " & _
                        "0 as a  " & _
                        ",a.Acno,a.name,NVL(c2.newvalue,m.limit) limit,c1.newvalue dPower,n.Rate1,o.TotalInt, cast('" & _
                        GetDateStringForSQL(FromDate, False) & _
                        "' as date) stdate, c1.corrdate enddate, 0 as idays" & _
                        " "
                    sql = sql & " from accounts a,accounttype Actyp, " & _
                               " (select  Acno,max(rate1) as Rate1 from intratemaster where ratetype = 2 and " & _
                               "NVL(rate1,0) <>0 and endingdate >='" & _
                               GetDateStringForSQL(FromDate, False) & "' group by acno) n, " & _
                               " (select a.Acno,sum(drinterest) as TotalInt from intapplieddetails a, limitaccount l  " & _
                               " where  a.acno = l.acno and l.status <> 9 and " & _
                               " a.IntApplyDate >= case when l.SanctionDate >= '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' then l.SanctionDate else '" & _
                               GetDateStringForSQL(FromDate, False) & "' end  and IntTodate<= '" & GetDateStringForSQL(ToDate, False) & "'  " & _
                               " and NVL(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                               " and NVL(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                               " group by a.acno) o, " & _
                               " (select l.Acno,sum(l.amount) as Limit,sum(l.drawingpower) as DPower  from limitaccount l where NVL(l.status,0)<>9   " & _
                               " and NVL(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                               " and NVL(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                               " group by l.acno) m " & _
                               " ,changehistory c1 left outer join changehistory c2  " & _
                               " on c1.batchid=c2.batchid and c1.corrdate = c2.corrdate and c2.tablecode = 235 And c2.fieldcode = 10 " & _
                               " where a.acno=m.acno and a.acno=n.acno and a.acno =o.acno and a.acno=c1.acno " & _
                               " and Actyp.code=a.actype and UPPER(Actyp.currencycode)=UPPER(a.currencycode) and " & _
                               " a.basetype = 4 and a.status <> 9 " & _
                               " and a.acno between " & fromacno & " and " & toacno & _
                               " and c1.tablecode = 235 " & _
                               "And c1.fieldcode = 15 " & _
                               "and c1.corrdate >='" & GetDateStringForSQL(FromDate, False) & "' "
                Else
                    ' SQL Server form of the same insert, using isnull where Oracle uses NVL.
                    sql = " Insert into " & tmpTable & _
                        " select a.Branchcode,Actyp.alphacode as Accounttype, a.openingdate, " & _
                        "0 as a  " & _
                        ",a.Acno,a.name,isnull(c2.newvalue,m.limit) limit,c1.newvalue dPower,n.Rate1,o.TotalInt, cast('" & _
                        FromDate.ToString(SQLDATEFORMAT(False)) & _
                        "' as datetime) stdate, c1.corrdate enddate, 0 as idays" & _
                        " "
                    sql = sql & " from accounts a,accounttype Actyp, " & _
                               " (select  Acno,max(rate1) as Rate1 from intratemaster where ratetype = 2 and " & _
                               "isnull(rate1,0) <>0 and endingdate >='" & _
                               FromDate.ToString(SQLDATEFORMAT(False)) & "' group by acno) n, " & _
                               " (select a.Acno,sum(drinterest) as TotalInt from intapplieddetails a, limitaccount l  " & _
                               " where  a.acno = l.acno and l.status <> 9 and " & _
                               " a.IntApplyDate >= case when l.SanctionDate >= '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' then l.SanctionDate else '" & _
                               FromDate.ToString(SQLDATEFORMAT(False)) & "' end  and IntTodate<= '" & ToDate.ToString(SQLDATEFORMAT(False)) & "'  " & _
                               " and isnull(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                               " and isnull(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                               " group by a.acno) o, " & _
                               " (select l.Acno,sum(l.amount) as Limit,sum(l.drawingpower) as DPower  from limitaccount l where isnull(l.status,0)<>9   " & _
                               " and isnull(l.todatint,0) = 0 and l.drawingpower > " & pMaxDrPower & _
                               " and isnull(l.SecurityCode,0) between " & pFromSecurityCode & " and " & pToSecurityCode & _
                               " group by l.acno) m " & _
                               " ,changehistory c1 left outer join changehistory c2  " & _
                               " on c1.batchid=c2.batchid and c1.corrdate = c2.corrdate and c2.tablecode = 235 And c2.fieldcode = 10 " & _
                               " where a.acno=m.acno and a.acno=n.acno and a.acno =o.acno and a.acno=c1.acno " & _
                               " and Actyp.code=a.actype and UPPER(Actyp.currencycode)=UPPER(a.currencycode) and " & _
                               " a.basetype = 4 and a.status <> 9 " & _
                               " and a.acno between " & fromacno & " and " & toacno & _
                               " and c1.tablecode = 235 " & _
                               "And c1.fieldcode = 15 " & _
                               "and c1.corrdate >='" & FromDate.ToString(SQLDATEFORMAT(False)) & "' "
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(sql, True, 180)
                Else
                    ExecuteQuery(sql, False, 180)
                End If
                ' Adds an auto key column. On Oracle the existing rows get -1, -2, ... from
                ' -rownum, so they can never clash with the sequence values, starting at 0, that
                ' the loop assigns.
                If DBType = DataBaseTypeEnum.Oracle Then
                    sql = " alter table " & tmpTable & " add (auto Number(10))"
                    ExecuteQuery(sql, False, 180)
                    sql = " update " & tmpTable & " set auto = -rownum"
                    ExecuteQuery(sql, False, 180)
                    sql = " alter table " & tmpTable & " add constraint " & "pk_" & tmpTable & " primary key (auto)"
                    ExecuteQuery(sql, False, 180)
                    sql = "Create SEQUENCE SEQ_" & tmpTable & " START WITH 0 MAXVALUE 999999999999999999999999999  MINVALUE 0  NOCYCLE  NOCACHE  NOORDER"
                    ExecuteQuery(sql, False, 180)
                Else
                    ' On SQL Server the identity column numbers the existing rows from 1, and both
                    ' statements go in one batch.
                    sql = " alter table " & tmpTable & " add auto int identity(1,1) not null;"
                    sql = sql & " alter table " & tmpTable & " add constraint " & "pk_" & tmpTable & " primary key (auto)"
                    ExecuteQuery(sql, False, 180)
                End If
                ' The table is reloaded after the key column exists, so every loaded row carries
                ' its auto value.
                sql = " select * from " & tmpTable & " order by acno,enddate"
                rsCC = OpenDataTable(sql, rsCC, tmpTable, False)
                ' Rows must arrive ordered by acno then enddate: each row's end is taken from the
                ' next row of the same account. The index is an Integer. With change dates
                ' D1 < D2, the first row runs from FromDate to D2 and the second from D2 to ToDate.
                For i1 As Integer = 0 To rsCC.Rows.Count - 1
                    ' An account opened after FromDate starts its slice on its opening date
                    ' instead.
                    If (CType(rsCC.Rows(i1)("openingdate"), Date) > CType(rsCC.Rows(i1)("stdate"), Date)) Then
                        rsCC.Rows(i1)("stdate") = rsCC.Rows(i1)("openingdate")
                    End If
                    If Not i1 = rsCC.Rows.Count - 1 Then
                        If rsCC.Rows(i1)("acno") = rsCC.Rows(i1 + 1)("acno") Then
                            rsCC.Rows(i1)("enddate") = rsCC.Rows(i1 + 1)("enddate")
                            ' The next row's start becomes its own change date. This happens
                            ' before that row's end is overwritten on the following pass.
                            rsCC.Rows(i1 + 1)("stdate") = rsCC.Rows(i1 + 1)("enddate")
                            rsCC.Rows(i1)("idays") = DateDiff(DateInterval.Day, CType(rsCC.Rows(i1)("stdate"), Date), CType(rsCC.Rows(i1)("enddate"), Date))
                        Else
                            ' The last row of an account, including an account's only row, runs to
                            ' ToDate; the branch below does the same for the very last row of the
                            ' table.
                            rsCC.Rows(i1)("enddate") = ToDate
                        End If
                    ElseIf (i1 = rsCC.Rows.Count - 1) Then
                        rsCC.Rows(i1)("enddate") = ToDate
                    End If
                    ' idays is computed for every row once its start and end are settled, then
                    ' copied into a, so in this mode a holds days rather than months.
                    rsCC.Rows(i1)("idays") = DateDiff(DateInterval.Day, CType(rsCC.Rows(i1)("stdate"), Date), CType(rsCC.Rows(i1)("enddate"), Date))
                    rsCC.Rows(i1)("a") = rsCC.Rows(i1)("idays")
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' On Oracle each row's negative auto value is replaced with the next
                        ' sequence value.
                        rsCC.Rows(i1)("Auto") = GetNextSequenceValue("SEQ_" & tmpTable)
                    End If
                Next
                ' The final query reads iDays from the scratch table, where every row was inserted
                ' with 0, so the loop's values must reach the table through this call first.
                UpdateDataTableOpenConn(rsCC)
                ' Each row shows its own MinAmtInt, using 36500 (365 days times 100). A row is
                ' kept when the account's TotalInt is below the sum across all of its slices.
                ' Example at UtilPer 60 and rate 12: 100000 for 200 days gives 60000*12*200/36500
                ' ≈ 3945.21, and 150000 for 165 days gives ≈ 4882.19, for ≈ 8827.40 in total.
                sql = "select t.*,t.dPower * " & UtilPer & " /100 as MinAmtOfInt ,(t.dPower * " & UtilPer & " /100 ) * t.rate1 * " & _
              "t.iDays" & _
              "/36500 as MinAmtInt " & _
              " from " & tmpTable & " t  where t.totalInt < " & _
              " (select sum(dpower * " & UtilPer & " /100 * rate1 * iDays/36500) from " & tmpTable & _
              " where acno=t.acno )" & _
              " order by t.acno,t.enddate"
                rsCC = OpenDataTable(sql, "", True)
            End If

            Return rsCC
        Catch ex As Exception
            ' The wrapped error carries this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetCommitmentCharges", g_modName, True)
        Finally
            ' Runs after success or failure, dropping the scratch table and, on Oracle, the
            ' sequence named after it; cnClose then closes the connection.
            If tmpTable.Trim <> "" Then DropTableExist(tmpTable, True)
            If DBType = DataBaseTypeEnum.Oracle Then DropSequence("SEQ_" & tmpTable)
            cnClose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the lowest account type code with basetype 6 and scheme nature F or R. MIN over no
    ''' matching rows still gives one row whose code is null.
    ''' </summary>
    Function GetFDACMin() As DataTable
        Try
            Dim sql1 As String = "select min(code) as code from accounttype where basetype=6 and (SchemeNature='F' or SchemeNature='R') "
            Return OpenDataTable(sql1, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDACMin", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest code under the same filter as GetFDACMin, with a single null row when no
    ''' type matches.
    ''' </summary>
    Function GetFDACMax() As DataTable
        Try
            Dim sql1 As String = "select max(code) as code from accounttype where basetype=6 and (SchemeNature='F' or SchemeNature='R')"
            Return OpenDataTable(sql1, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDACMax", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns yearenddate from every bankparameters row, in a DataTable named "accounttype" like
    ''' the two lookups above.
    ''' </summary>
    Function GetYEARENDDATE() As DataTable
        Try
            Dim sql1 As String = "select yearenddate from bankparameters"
            Return OpenDataTable(sql1, "accounttype", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetYEARENDDATE", g_modName, True)
        End Try
    End Function
End Class
