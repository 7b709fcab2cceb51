' Computes daily-balance credit interest for a range of accounts and reads loan schedules and loan
' interest activity for one account. The interest path is a chain of work tables, each built from
' the one before: a per-account calendar grid, then a per-day balance, rate and interest table
' under strDummyTableName, then per-rate totals with tax in the Final table, then one total per
' account in the Final2 table. Those totals are then either written into accountmaster or read
' back into the ByRef outputs, and history rows may be appended from Final. Oracle and the other
' engine get parallel SQL: CREATE TABLE AS with NVL on one side, SELECT INTO with ISNULL on the
' other. The loan helpers each run a single filtered query for one account and date window.
Option Strict Off
Option Explicit On

Imports System.Text

Imports Solroza.Banking.CBS.Enums

Partial Public Class dIntCalc
    Inherits DataCommon
    '----------------------------------------------------------------------------------------------------------------------------
    'Module Name   : dIntCalc
    'Date          : 21 Nov 2006
    'Purpose       : Designer class for DAL
    '       
    'Modification History
    '----------------------------------------------------------------------------------------------------------------------------
    'Date       Name           Modification
    '
    '-----------------------------------------------------------------------------
#Region "GenerateDailySaving Interest for Loans Update Accountmaster (if applied..)"
    ''' <summary>
    ''' Name 		: GenerageDailySavingCalTable
    ''' Created    	: 10 June 2013
    ''' Purpose    	: FOr calculating  DailySaving Interest amount for a  Loans
    ''' Inputs 		: 
    '''              : - from acno, toAcno, From date, tO date
    '''  Flag                : IsdailySavingRpt -
    '''              : 
    ''' Outputs 	: DataTable containing theDaily Interest Calculated Data
    '''    
    Public Function GenerateDailySavingCalTable(ByVal dblFromacno As Double, ByVal dblToAcno As Double, ByVal dtFromdate As Date, _
                                              ByVal dtToDate As Date, ByVal strDummyTableName As String, ByVal blnPartyEffect As Boolean, _
                                              ByVal strRptDesc As String, Optional ByVal blnFromAcclose As Boolean = False, Optional _
                                              ByRef curInt As Decimal = 0, Optional ByRef curTaxOnCr As Decimal = 0) As DataTable

        Dim rsCalDtls As DataTable
        Dim sqlstring As String
        Dim dtPrdDate As Date
        sqlstring = String.Empty

        Try
            ' The bank working date is stamped on every daily row as ProductDate. A normal run
            ' later writes it into accountmaster as the new interest-applied date.
            dtPrdDate = getBankWorkingDate()

            ' On Oracle the date grid is a permanent table named tmpRegiondateMst, so it is
            ' dropped first; CREATE TABLE AS fails if the table already exists.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                DropTableExist("tmpRegiondateMst", True)
                ' Cross-joins every account in the range with every calendar date from
                ' regiondatemst inside the window, giving one row per account per day. For
                ' example, accounts 101 to 102 over 1 to 3 January give six rows. A day missing
                ' from regiondatemst gets no row and earns no interest.
                sqlstring = " Create Table tmpRegiondateMst as  select distinct acno, r.Englishdate AS  Englishdate  " & _
                                          " from  accounts a, regiondatemst r where a.acno between " & dblFromacno & " And " & _
                                          dblToAcno & " and r.englishdate >='" & dtFromdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and  r.englishdate <='" & _
                                          dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"

            Else
                ' The daily table, Final and Final2 must not exist before SELECT INTO recreates
                ' them, so all three are dropped before any work starts. The Oracle branch does
                ' the same drops further down.
                DropTableExist(strDummyTableName, True)
                DropTableExist(strDummyTableName & "Final", True)
                DropTableExist(strDummyTableName & "Final2", True)

                ' The leading # makes the date grid a local temporary table, so it is tied to the
                ' connection that runs these statements.
                sqlstring = " select distinct acno, r.Englishdate AS  Englishdate INTO  #tmpRegiondateMst" & _
                                          " from  accounts a, regiondatemst r where a.acno between " & dblFromacno & " And " & _
                                          dblToAcno & " and r.englishdate >='" & dtFromdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and  r.englishdate <='" & _
                                          dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"

            End If

            ' The date grid must exist before the daily-balance statement below, which reads from
            ' it.
            ExecuteQuery(sqlstring, False, 180)
            sqlstring = String.Empty

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle drops the three work tables only after its date grid is built; the other
                ' engine dropped them before building its grid.
                DropTableExist(strDummyTableName, True)
                DropTableExist(strDummyTableName & "Final", True)
                DropTableExist(strDummyTableName & "Final2", True)

                ' Builds one row per account per day. The balance is that day's closing balance
                ' when balances has a row for the day. Otherwise it is the opening balance of a
                ' later-dated balances row, which is the balance carried until the next posting.
                ' Failing that it is the account's opening balance, and failing that zero. Days
                ' before crinterestappldate are excluded, falling back to openingdate when that is
                ' null, so accrual restarts from the last application. Only days strictly between
                ' the pattern's startingdate and endingdate are kept, and that WHERE test also
                ' removes accounts with no matching pattern.
                sqlstring = " Create table " & strDummyTableName & " as  with inline1 as (SELECT   b1.acno, b1.openingbalance, b1.trndate " & _
                                                  "FROM balances b1 where b1.acno between " & dblFromacno & " and  " & dblToAcno & " ORDER BY b1.trndate) " & _
                                                  "select  bal.acno,a1.crpattern,bal.englishdate,bal.balance," & _
                                                  "cast('" & dtFromdate.ToString(SQLDATEFORMAT(False), usCulture) & "' as date) as FromDate" & _
                                                  ",cast('" & dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as date) " & _
                                                  " as ToDate,cast('" & dtPrdDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                                  "' as date) " & _
                                                  " as ProductDate," & _
                                                  " case  when bal.balance <= cr.amount1 then rate1" & _
                                                  " when bal.balance <= cr.amount2 then rate2 " & _
                                                  " when bal.balance <= cr.amount3 then rate3" & _
                                                  " when bal.balance <= cr.amount4 then rate4 " & _
                                                  " when bal.balance <= cr.amount5 then rate5" & _
                                                  " when bal.balance <= cr.amount6 then rate6 " & _
                                                  " when bal.balance <= cr.amount7 then rate7" & _
                                                  " when bal.balance <= cr.amount8 then rate8 " & _
                                                  " when bal.balance <= cr.amount9 then rate9" & _
                                                  " when bal.balance <= cr.amount10 then rate10  end as CrRate ," & _
                                                  " round((((case   when bal.balance <= cr.amount1 then rate1" & _
                                                  " when bal.balance <= cr.amount2  then rate2  " & _
                                                  " when bal.balance <= cr.amount3 then rate3  " & _
                                                  " when bal.balance <= cr.amount4 then rate4  " & _
                                                  " when bal.balance <= cr.amount5 then rate5" & _
                                                  " when bal.balance <= cr.amount6 then rate6 " & _
                                                  " when bal.balance <= cr.amount7 then rate7 " & _
                                                  " when bal.balance <= cr.amount8 then rate8  " & _
                                                  " when bal.balance <= cr.amount9 then rate9 " & _
                                                  " when bal.balance <= cr.amount10 then rate10 " & _
                                                  "  end) * bal.balance *1 )/36500),2) as CreditInterest,bal.balance as crProduct " & _
                                                  "from" & _
                                                  " (select r.acno as acno,r.englishdate as englishdate," & _
                                                  "nvl(b.closingbalance, " & _
                                                  " NVL((SELECT inline1.openingbalance FROM inline1 WHERE inline1.acno = r.acno and inline1.trndate > r.englishdate AND Rownum <2),nvl((select openingbalance from " & _
                                                  " accounts a where a.acno =r.acno),0))) as balance" & _
                                                  " from tmpRegiondateMst r  ,balances b where r.englishdate=b.trndate(+) " & _
                                                  "and b.acno(+) = r.acno and  r.acno between " & dblFromacno & " and  " & dblToAcno & _
                                                  " and r.englishdate >=(select nvl(am.crinterestappldate,a.openingdate) " & _
                                                  "from accounts a,accountmaster am  where a.acno =am.acno and am.acno = r.acno) " & _
                                                  "and  r.englishdate <='" & dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                                                  " ) bal ,accountmaster a1 left outer join " & _
                                                  " creditratepattern cr on a1.crpattern =cr.code " & _
                                                  " where bal.acno =a1.acno   and cr.startingdate < bal.englishdate and cr.endingdate > bal.englishdate order by acno,englishdate "

            Else

                ' The tier CASE picks the rate of the first amountN that the balance does not
                ' exceed; a balance above amount10 gets a null rate and null interest. Daily
                ' interest is round(rate * balance / 36500, 2), one day at an annual percent over
                ' 365 days. Example: balance 10000 at rate 4 gives 40000 / 36500 = 1.0959, which
                ' rounds to 1.10. Here TOP 1 with ORDER BY trndate takes the earliest later
                ' balances row.
                sqlstring = " select  bal.acno,a1.crpattern,bal.englishdate,bal.balance," & _
                                                "cast('" & dtFromdate.ToString(SQLDATEFORMAT(False), usCulture) & "' as datetime) as FromDate" & _
                                                ",cast('" & dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as datetime) " & _
                                                " as ToDate,cast('" & dtPrdDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                                                "' as datetime) " & _
                                                " as ProductDate," & _
                                                " case  when bal.balance <= cr.amount1 then rate1" & _
                                                " when bal.balance <= cr.amount2 then rate2 " & _
                                                " when bal.balance <= cr.amount3 then rate3" & _
                                                " when bal.balance <= cr.amount4 then rate4 " & _
                                                " when bal.balance <= cr.amount5 then rate5" & _
                                                " when bal.balance <= cr.amount6 then rate6 " & _
                                                " when bal.balance <= cr.amount7 then rate7" & _
                                                " when bal.balance <= cr.amount8 then rate8 " & _
                                                " when bal.balance <= cr.amount9 then rate9" & _
                                                " when bal.balance <= cr.amount10 then rate10  end as CrRate ," & _
                                                " round((((case   when bal.balance <= cr.amount1 then rate1" & _
                                                " when bal.balance <= cr.amount2  then rate2  " & _
                                                " when bal.balance <= cr.amount3 then rate3  " & _
                                                " when bal.balance <= cr.amount4 then rate4  " & _
                                                " when bal.balance <= cr.amount5 then rate5" & _
                                                " when bal.balance <= cr.amount6 then rate6 " & _
                                                " when bal.balance <= cr.amount7 then rate7 " & _
                                                " when bal.balance <= cr.amount8 then rate8  " & _
                                                " when bal.balance <= cr.amount9 then rate9 " & _
                                                " when bal.balance <= cr.amount10 then rate10 " & _
                                                "  end) * bal.balance *1 )/36500),2) as CreditInterest,bal.balance as crProduct" & _
                                                " into " & strDummyTableName & _
                                                " from" & _
                                                " (select r.acno as acno,r.englishdate as englishdate," & _
                                                "isnull(b.closingbalance, " & _
                                                " isnull((select top 1 openingbalance from balances b1 where b1.acno=r.acno " & _
                                                 " and trndate > r.englishdate order by trndate),isnull((select openingbalance from " & _
                                                " accounts a where a.acno =r.acno),0))) as balance" & _
                                                " from #tmpRegiondateMst r left " & _
                                                " outer join balances b" & _
                                                " on r.englishdate=b.trndate and b.acno =r.acno" & _
                                                " where " & _
                                                " r.acno between " & dblFromacno & " and  " & dblToAcno & _
                                                " and r.englishdate >=(select isnull(am.crinterestappldate,a.openingdate) " & _
                                                "from accounts a,accountmaster am  where a.acno =am.acno and am.acno = r.acno) " & _
                                                "and  r.englishdate <='" & dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                                                  " ) bal ,accountmaster a1 left outer join " & _
                                                  " creditratepattern cr on a1.crpattern =cr.code " & _
                                                  " where bal.acno =a1.acno   and cr.startingdate < bal.englishdate and cr.endingdate > bal.englishdate order by bal.acno,bal.englishdate "

            End If


            ' After this step the daily table holds every qualifying account-day with its CrRate
            ' and CreditInterest. The Final step reads it.
            ExecuteQuery(sqlstring, False, 180)
            sqlstring = String.Empty

            ' To get the total final amount to be credited and total applied Tax Amount
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Groups the daily rows by account, customer, tax pattern, credit pattern and
                ' rate. An account whose balance crossed tiers therefore yields one row per rate
                ' used. TDS is round(sum of interest * min(itaxrate) / 100, 2); for example 33.00
                ' of interest at a tax rate of 10 gives 3.30. A customer with no ITaxRatePattern
                ' match gets a null itaxrate and a null TDS. Fromdate is the interest-applied or
                ' opening date, not dtFromdate.
                sqlstring = "Create table " & strDummyTableName & "Final as " & _
                                             "select cu.code as Customernumber,nvl(cu.sbtaxratepattern,0) as ITPattern, a.acno as acno ,am.crpattern,c.crrate ,sum(CreditInterest) as creditint," & _
                                             "round( sum(CreditInterest) * min(i.itaxrate) /100,2) as TDS,min(ProductDate) as ProductDate,min(nvl(am.crinterestappldate,a.openingdate)) as Fromdate, " & _
                                             " min(todate) as Todate " & _
                                             " from " & strDummyTableName & " c,accounts a,customer cu " & _
                                              " left outer join ITaxRatePattern i " & _
                                                                  "on cu.sbtaxratepattern = i.itaxno,accountmaster am " & _
                                              "where  a.customernumber = cu.code And c.acno = a.acno and  a.acno =am.acno group by a.acno, " & _
                                             " cu.code ,sbtaxratepattern ,am.crpattern ,c.crrate order by acno "

                'create a final table
                ExecuteQuery(sqlstring, False, 180)

                ' Collapses the per-rate rows into one row per account, treating null interest or
                ' TDS as zero. For example, rows of 20.00 at rate 4 and 13.00 at rate 5 become
                ' creditint 33.00.
                sqlstring = "Create table " & strDummyTableName & "Final2 as " & _
                                            "select sum(nvl(creditint,0)) as creditint,sum(nvl(tds,0)) as tds ,min(productdate) as productdate,acno " & _
                                            " from  " & strDummyTableName & "Final group by acno"

                'create final2 table
                ExecuteQuery(sqlstring, False, 180)


            Else
                ' Same grouping and TDS rule as the Oracle branch, written as SELECT INTO so the
                ' Final table is created by the statement itself.
                sqlstring = "select cu.code as Customernumber,isnull(cu.sbtaxratepattern,0) as ITPattern, a.acno as acno ,am.crpattern,c.crrate ,sum(CreditInterest) as creditint," & _
                                             "round( sum(CreditInterest) * min(i.itaxrate) /100,2) as TDS,min(ProductDate) as ProductDate,min(isnull(am.crinterestappldate,a.openingdate)) as Fromdate, " & _
                                             " min(todate) as Todate" & _
                                             " into " & strDummyTableName & "Final" & _
                                             " from " & strDummyTableName & " c,accounts a,customer cu " & _
                                              " left outer join ITaxRatePattern i " & _
                                                                  "on cu.sbtaxratepattern = i.itaxno,accountmaster am " & _
                                              "where  a.customernumber = cu.code And c.acno = a.acno and  a.acno =am.acno group by a.acno, " & _
                                             " cu.code ,sbtaxratepattern ,am.crpattern ,c.crrate order by acno "

                'create final table of credit amount
                ExecuteQuery(sqlstring, False, 180)

                ' One row per account, summing with nulls as zero; this is the table both the
                ' update and the read-back use.
                sqlstring = "select sum(isnull(creditint,0)) as creditint,sum(isnull(tds,0)) as tds ,min(productdate) as productdate,acno" & _
                                            " into " & strDummyTableName & "Final2 from  " & strDummyTableName & "Final group by acno"
                'create final2 table

                ExecuteQuery(sqlstring, False, 180)

            End If


            ' When blnPartyEffect is True, the totals are written into accountmaster. When it is
            ' False, nothing in accountmaster changes and only the ByRef outputs are filled from
            ' Final2.
            If blnPartyEffect Then
                'Updating the credit interest on the accountmaster
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then


                    ' A normal run also moves crinterestappldate to the product date, so the next
                    ' run's daily table starts from there. The account-close path leaves that date
                    ' alone and updates only the amounts.
                    If Not blnFromAcclose Then
                        ' The correlated subquery uses rownum<2 to take a single Final2 row per
                        ' account. The outer IN limits the update to accounts that have a Final2
                        ' row and lie in the range, so accounts with no qualifying days keep their
                        ' old values.
                        sqlstring = "update accountmaster a " & _
                                    "  set (crinterest,crinterestappldate,TaxOnCrInt)  = " & _
                                    "  (select s.creditint, s.productdate,NVL(s.TDS,0) as TDS " & _
                                    " from   " & strDummyTableName & "Final2 S where a.acno = s.acno and rownum<2) " & _
                                    " where acno in(select s.acno  from   " & strDummyTableName & "Final2 S where  s.acno between " & dblFromacno & " and " & dblToAcno & " ) "
                    Else
                        sqlstring = "update accountmaster a " & _
                                    "  set (crinterest,TaxOnCrInt)  = " & _
                                    "  (select s.creditint, NVL(s.TDS,0) as TDS " & _
                                    " from   " & strDummyTableName & "Final2 S where a.acno = s.acno and rownum<2) " & _
                                    " where acno in(select s.acno  from   " & strDummyTableName & "Final2 S where  s.acno between " & dblFromacno & " and " & dblToAcno & " ) "

                    End If

                Else
                    If Not blnFromAcclose Then
                        ' This engine uses the UPDATE ... FROM join form instead of a correlated
                        ' subquery. The join limits the update to accounts present in Final2
                        ' within the range.
                        sqlstring = "update accountmaster  set crinterest = s.creditint  " & _
                                   " ,crinterestappldate =s.productdate,TaxOnCrInt=" & GetIsNullForSQL() & "(s.TDS,0) " & _
                                    " from   " & strDummyTableName & "Final2 S,accountmaster a where a.acno =s.acno and a.acno between " & dblFromacno & " and " & dblToAcno


                    Else
                        ' Account-close variant: it sets only crinterest and TaxOnCrInt, so the
                        ' interest-applied date is untouched.
                        sqlstring = "update accountmaster  set crinterest = s.creditint  " & _
                                   " ,TaxOnCrInt=" & GetIsNullForSQL() & "(s.TDS,0) " & _
                                    " from   " & strDummyTableName & "Final2 S,accountmaster a where a.acno =s.acno and a.acno between " & dblFromacno & " and " & dblToAcno


                    End If

                End If

                ExecuteQuery(sqlstring, False, 180)
                ' The read-back uses only dblFromacno, so the ByRef totals describe the first
                ' account of the range. The account-close caller gets the values just written to
                ' accountmaster.
                If blnFromAcclose Then
                    sqlstring = "select " & GetIsNullForSQL() & "(crinterest,0) as creditint," _
                              & GetIsNullForSQL() & "(TaxOnCrInt,0) as TaxOnCrInt" _
                              & " from accountmaster where acno = " & dblFromacno
                    rsCalDtls = OpenDataTable(sqlstring, "accountmaster", False)
                    If Not IsNothing(rsCalDtls) AndAlso rsCalDtls.Rows.Count > 0 Then
                        ' If no row comes back, curInt and curTaxOnCr keep whatever values the
                        ' caller passed in.
                        curInt = rsCalDtls.Rows(0)("creditint")
                        curTaxOnCr = rsCalDtls.Rows(0)("TaxOnCrInt")
                    End If
                End If
            Else
                ' Without the accountmaster update, the same two totals are read straight from
                ' Final2 for dblFromacno, with nulls turned into zero.
                sqlstring = "select " & GetIsNullForSQL() & "(creditint,0) as crinterest," _
                          & GetIsNullForSQL() & "(TDS,0) as TaxOnCrInt" _
                          & " from " & strDummyTableName & "Final2 where acno = " & dblFromacno
                rsCalDtls = OpenDataTable(sqlstring, strDummyTableName & "Final2", False)
                If Not IsNothing(rsCalDtls) AndAlso rsCalDtls.Rows.Count > 0 Then
                    curInt = rsCalDtls.Rows(0)("crinterest")
                    curTaxOnCr = rsCalDtls.Rows(0)("TaxOnCrInt")
                End If
            End If

            ' History rows are written only for non-close runs that supply a non-blank
            ' description. Because And is used rather than AndAlso, strRptDesc.Trim is evaluated
            ' on every call.
            If Not blnFromAcclose And strRptDesc.Trim <> "" Then
                ' Inserts one history row per Final row, that is, per account and rate, with the
                ' credit rate, interest and TDS. Every debit, clearing and penal column is set to
                ' zero and IntApplyDate to null. Quotes in the description are doubled so it fits
                ' inside the SQL literal. The Oracle form fills Auto from a sequence.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                    'Insert into InterestCalcHistory table
                    sqlstring = "Insert Into InterestCalcHistory (Auto,Acno,UserInputStDate,UserInputEndDate,IntFromDate, " & _
                    "IntToDate,CrPattern,ProductDate,MonthID,DrawingPower,CrProduct, " & _
                    " CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct, " & _
                    " AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate, " & _
                    " IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays, " & _
                    " AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt) " & _
                    " select SEQ_INTERESTCALCHISTORY.nextval,acno,'" & dtFromdate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  as userinputstdate,'" & dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as userinputenddate,Fromdate, " & _
                                            " todate, crpattern,productdate,0 as monthid,0 as drawingpower,0 as crproduct," & _
                                                     GetIsNullForSQL() & "(Crrate,0) as crrate,  " & _
                                                      GetIsNullForSQL() & "(Creditint,0) as crinterestamt,0 as drproduct, " & _
                                                      " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                                                      " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                                                      " productdate as IntCalcDate,null as IntApplyDate,'" & strRptDesc.Replace("'", "''") & "' as ReportDesc, 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                                                      " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,tds " & _
                                                      " from " & strDummyTableName & "Final"

                Else

                    ' Same column mapping as the Oracle insert, except that no Auto value is
                    ' supplied here.
                    sqlstring = "Insert Into InterestCalcHistory (Acno,UserInputStDate,UserInputEndDate,IntFromDate, " & _
                       "IntToDate,CrPattern,ProductDate,MonthID,DrawingPower,CrProduct, " & _
                       " CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct, " & _
                       " AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate, " & _
                       " IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays, " & _
                       " AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt) " & _
                       " select acno,'" & dtFromdate.ToString(SQLDATEFORMAT(False), usCulture) & _
                       "'  as userinputstdate,'" & dtToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' as userinputenddate,Fromdate, " & _
                                               " todate, crpattern,productdate,0 as monthid,0 as drawingpower,0 as crproduct," & _
                                                        GetIsNullForSQL() & "(Crrate,0) as crrate,  " & _
                                                         GetIsNullForSQL() & "(Creditint,0) as crinterestamt,0 as drproduct, " & _
                                                         " 0 as drrate,0 as drinterestamt,0 as agclgproduct,0 as AgClgRate, " & _
                                                         " 0 as AgClgInterestAmt,0 as PnlProduct,0 as PnlRate,0 as PnlInterestAmt, " & _
                                                         " productdate as IntCalcDate,null as IntApplyDate,'" & strRptDesc.Replace("'", "''") & "' as ReportDesc, 0 as InterestIndCr,0 as InterestIndDr,0 as InterestIndPenal,0 as DrProdDays," & _
                                                         " 0 as AgClgProdDays,0 as PenalProdDays,0 as DrBalance,tds " & _
                                                         " from " & strDummyTableName & "Final"

                End If

                ExecuteQuery(sqlstring, False, 180)

            End If
            ' The WHERE 1=2 condition matches no rows, so this call matters only through the True
            ' flag passed to ExecuteQuery. Every other call in this method passes False.
            ExecuteQuery("select * from bankparameters where 1=2", True, 180)

        Catch ex As Exception
            ' Any failure in the chain is rethrown as the wrapped error tagged with this method's
            ' name. The Finally block still removes the date grid and the daily table.
            Throw LANVOVEXError(ex, "GenerateDailySavingCalTable", gModuleName, True)

        Finally
            rsCalDtls = Nothing
            ' Runs on success and failure alike. The date grid and the daily table are dropped
            ' here, while Final and Final2 stay until the next call drops them at its start.
            DropTableExist("tmpRegiondateMst", True)
            If strDummyTableName.Trim.Length <> 0 Then
                DropTableExist(strDummyTableName, True)
            End If


        End Try

        ' The method always returns Nothing; its results come through curInt, curTaxOnCr,
        ' accountmaster and the history table.
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Returns the monthlytransactions rows of one account inside the date window that match the
    ''' fixed Type, crdr and status filter. The extra TrnDate upper bound repeats the BETWEEN limit.
    ''' </summary>
    Public Function GetInterestTrnForAcNoNDate(ByVal pdblAcNo As Double, ByVal pStDt As Object, _
    ByVal pEndDt As Object) As DataTable
        Dim rsLoanRepay As DataTable
        Dim sqlstring As String
        Try
            ' pStDt and pEndDt are Objects passed through CDate, so a value that cannot convert to
            ' a date throws here and is rethrown wrapped.
            sqlstring = "select AcNo,TrnDate,Amount from monthlytransactions where acno = " & pdblAcNo & _
                   "  and trnDate between '" & CDate(pStDt).ToString(SQLDATEFORMAT(False), usCulture) & _
                   "'  and '" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & _
                   "' and Type = 21 and crdr = 6 and status = 0 And TrnDate <= '" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & "'"

            ' The wrapped rethrow in the Catch means the Return below is reached only when the
            ' query succeeds.
            rsLoanRepay = OpenDataTable(sqlstring, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestTrnForAcNoNDate", gModuleName, True)
        End Try
        Return rsLoanRepay

    End Function

    ''' <summary>
    ''' Name 		: GetLoanRepay
    ''' Created  	: 25 Nov 2006
    ''' Purpose  	: Get Loan Repayments Sechdule
    ''' Inputs 	: Account Number
    '''            : Start and End Date for Interest Calculation 
    ''' Outputs 	: DataTable with repayments 
    Public Function GetLoanRepay(ByVal pdblAcNo As Double, ByVal pStDt As Object, _
                             ByVal pEndDt As Object) As DataTable
        Dim rsLoanRepay As DataTable
        Dim sqlstring As New StringBuilder

        Try
            ' An instalment row qualifies in three cases: its instalmentdate falls in the window,
            ' its PaymentDate falls in the window, or it is still unpaid (null PaymentDate) and
            ' was due by the end date. For example, an unpaid instalment from before pStDt is
            ' still returned as overdue.
            sqlstring.Append("select * from LoanRepaymentsSchedule " & " where acno = " & pdblAcNo & " and ")
            sqlstring.Append("((instalmentdate >= '" & CDate(pStDt).ToString(SQLDATEFORMAT(False), usCulture) & _
                             "' and  instalmentdate  <= '" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & "') or")
            sqlstring.Append("(PaymentDate >='" & CDate(pStDt).ToString(SQLDATEFORMAT(False), usCulture) & "' and paymentdate <='" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & _
                             "') or (PaymentDate is null and instalmentdate  <='" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & "'))")
            ' Rows come back in SerialNo order, so callers can walk the schedule in sequence.
            sqlstring.Append("order by  SerialNo")
            rsLoanRepay = OpenDataTable(sqlstring.ToString(), "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepay", gModuleName, True)
        Finally
            sqlstring = Nothing
        End Try
        Return rsLoanRepay
    End Function

    ''' <summary>
    ''' Name 		: GetTrnLoanDetails
    ''' Created  	: 14 Jan 2007
    ''' Purpose  	: Get Loan Transactions  for given period
    ''' Inputs 	: Account Number
    '''            : Start and End Date for Interest Calculation 
    ''' Outputs 	: DataTable with repayments 
    Public Function GetTrnLoanDetails(ByVal pdblAcNo As Double, ByVal pStDt As Object, _
                            ByVal pEndDt As Object) As DataTable
        Dim rsTrnLoan As DataTable
        Dim sqlstring As New StringBuilder

        Try
            ' Only transactions with some interest due or received are returned, ordered by
            ' trndate within the inclusive window.
            sqlstring.Append("select * from TRNLOANDETAILS where acno = " & pdblAcNo & " and ")
            sqlstring.Append(" trndate >= '" & CDate(pStDt).ToString(SQLDATEFORMAT(False), usCulture) & _
                             "' and  trndate <= '" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & "'")
            sqlstring.Append(" and (recinterest > 0 or dueinterest > 0) ")
            sqlstring.Append(" order by  trndate")
            rsTrnLoan = OpenDataTable(sqlstring.ToString(), "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnLoanDetails", gModuleName, True)
        Finally
            sqlstring = Nothing
        End Try
        Return rsTrnLoan
    End Function

    ''' <summary>
    ''' Name 		: GetTrnLoanDetailsAtStdate
    ''' Created  	: 11 July 2007
    ''' Purpose  	: Get Loan Transactions  due balance upto period
    ''' Inputs 	: Account Number
    ''' Outputs 	: Decimal Value
    ''' </summary>
    ''' <param name="pdblAcNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTrnLoanDetailsAtStdate(ByVal pdblAcNo As Double, ByVal pStDt As Object) As DataTable
        Dim rsTrnLoan As DataTable
        Dim sqlstring As New StringBuilder

        Try
            ' Outstanding interest is total dueinterest minus total recinterest for all
            ' transactions up to the given date, with no lower bound. The result is one row with
            ' column dueint, which is null when the account has no rows.
            sqlstring.Append("select sum(dueinterest) -sum(recinterest) as dueint from trnloandetails ")
            sqlstring.Append("where acno = " & pdblAcNo & " and " & _
                             " trndate <= '" & CDate(pStDt).ToString(SQLDATEFORMAT(False), usCulture) & "'")
            rsTrnLoan = OpenDataTable(sqlstring.ToString(), "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnLoanDetailsAtStdate", gModuleName, True)
        Finally
            sqlstring = Nothing
        End Try
        Return rsTrnLoan
    End Function


    ''' <summary>
    ''' Name 		: GetPaidPrincipleAmount
    ''' Created  	: 29 Jan 2007
    ''' Purpose  	: Get Loan  Details for for Since and current
    ''' Inputs 	: Account Number
    ''' Outputs 	: DataTable with repayments 
    Public Function GetPaidPrincipleAmount(ByVal pdblAcNo As Double, ByVal dtDate As Date) As Decimal
        Dim objPaidPrin As Object
        Dim sqlstring As New StringBuilder

        Try
            ' Sums PrincipleBreakUp for instalments dated at least one month before dtDate; for
            ' example, a dtDate of 15 March gives a cutoff of 15 February. The dateadd call has no
            ' DBType branch, unlike the interest SQL above.
            sqlstring.Append("select sum(PrincipleBreakUp) from loanrepaymentsschedule  " & "where acno = " & pdblAcNo)
            sqlstring.Append("and instalmentdate <= dateadd(month,-1,'" & GetDateStringForSQL(dtDate, False) & "')")

            objPaidPrin = ExecuteScalar(sqlstring.ToString(), True)
            ' A Nothing result from ExecuteScalar is reported as zero principal paid; any other
            ' value is converted with CDec.
            If IsNothing(objPaidPrin) Then Return 0
            Return CDec(objPaidPrin)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPaidPrincipleAmount", gModuleName, True)
        Finally
            sqlstring = Nothing
        End Try
    End Function

End Class
