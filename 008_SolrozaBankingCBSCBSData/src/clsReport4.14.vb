' Produces a customer family report in which each account held by a customer head, or by a
' relative listed for that head, can show optional transaction totals. The method first builds a
' scratch table with one row per member account, within a customer-number range. It then hides all
' six amount column groups on the Crystal layout. For each filter the caller enables, it fills one
' amount column with sums of qualifying transactions and shows that column group again. Finally it
' reads the table, binds it to the report, and sets the header and footer texts. The scratch table
' is dropped in Finally on every path, and the same SQL is written twice, once for Oracle and once
' for SQL Server, chosen by DBType.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
    Inherits clsCommon


#Region " Constants and Variables "

#End Region

    ''' <summary>
    ''' Returns the loaded ReportDocument. It returns Nothing when report 9058 cannot be loaded or
    ''' when the scratch table has no rows. blnData is set True on success and False when there are
    ''' no rows, and it is left as the caller passed it when the report fails to load. The ByRef
    ''' check flags are only read. Each amount filter pairs one flag with one per-transaction
    ''' minimum amount.
    ''' </summary>
    Public Function GetFamilyRep(ByRef blnData As Boolean, ByVal Stdate As Date, ByVal EndDate As Date, _
                                                ByVal FromCust As Integer, ByVal ToCust As Integer, _
                                                ByRef CheCashcr As Boolean, ByRef CheCashDr As Boolean, _
                                                ByRef CheTranCr As Boolean, ByRef CheTranDr As Boolean, ByVal chkCreditClg As Boolean, _
                                                ByVal chkDebitClg As Boolean, ByVal CheCashCrAmt As Double, ByVal CheCashDrAmt As Double, _
                                                ByVal CheTranCrAmt As Double, ByVal CheTranDrAmt As Double, ByVal CheCreditClgAmt As Double, _
                                                ByVal CheDebitClgAmt As Double, ByVal TransCurrRate As Long, ByVal Curruncy As String, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' oRep wraps the Crystal report that GetReport loads, and every layout change below goes
        ' through its m_Report.
        Dim oRep As New clsCallReport
        Dim mBranchClause As String = ""
        Dim Str As String = ""
        Dim tblReport As DataTable
        Dim tempTranTable As String
        ' tblDest starts empty so that the Finally block drops a table only after a name has been
        ' built.
        Dim tblDest As String = ""
        Try

            ' The name joins the time (hhmmss, 12-hour clock), Int(Rnd()*1000) in the range 0 to
            ' 999, and the terminal id. For example, 10:15:30, Rnd 0.4271 and terminal 7 give
            ' TmpFamilyRegister1015304277. On Oracle this is an ordinary table, so any table
            ' already using that name is dropped first.
            If DBType = DataBaseTypeEnum.Oracle Then
                tblDest = "TmpFamilyRegister" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & "" & TerminalId
                DropTableExist(tblDest, True)
            Else
                ' The # prefix makes this a session-local temporary table on SQL Server, so no
                ' drop is needed beforehand.
                tblDest = "#TmpFamilyRegister" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & "" & TerminalId
            End If


            ' Only the start date picks the source table: DailyTransactions when it equals the
            ' working date, otherwise MonthlyTransactions, whatever EndDate is.
            If Stdate <> mWorkingDate Then
                tempTranTable = "MonthlyTransactions"
            Else
                tempTranTable = "DailyTransactions"
            End If

            ' The head-office branch sees accounts of every branch. Any other branch gets a filter
            ' on the accounts alias a for its own code.
            If mBranchCode <> HOBRANCHCODE Then
                mBranchClause = " and a.branchcode =" & mBranchCode
            End If

            ' The derived table cs unions two sets. The first is one Head/Self row (spousecode 0,
            ' relation 0, custid = customer code) for each customer in the range who has at least
            ' one customerspouse row. The second is every customerspouse row in the range, with
            ' its relation description. Each member is joined to its accounts by custid and
            ' branch, and to currency (case-insensitive) for notrate. The six amount columns start
            ' at 0.00, and Curruncy's quotes are doubled into the ConvCurr literal.
            If DBType = DataBaseTypeEnum.Oracle Then
                Str = "Create Table " & tblDest & " AS select cs.custno, cs.spousecode, cs.branchcode, cs.spousename, cs.custid, cs.relation, cs.RelName, " & _
                      "cs.dateofbirth ,a.acno  ,a.name ,a.currencycode , c.notrate ,'" & Replace(Curruncy, "'", "''") & "' as ConvCurr,  cast(0.00 as Number(19,2)) as Credit , " & _
                      " Cast(0.00 as Number(19,2)) as DebitCash , Cast(0.00 as Number(19,2)) as CreditTrf , " & _
                      " cast(0.00 as Number(19,2)) as DebitTrf , " & _
                      " cast(0.00 as Number(19,2)) as CreditClg , " & _
                      " cast(0.00 as Number(19,2)) as DebitClg " & _
                      " from accounts a,currency c,(select distinct c.code as custno, 0 as spousecode, c.branchcode, " & _
                      "cast('Head' as varchar2(100)) as Spousename, " & _
                      "  c.code as custid, " & _
                      " 0 as relation ,cast('Self' as nvarchar2(60)) as RelName , c.birthdate as dateofbirth " & _
                      "from customer c, " & _
                      " customerspouse cs " & _
                      " where c.code = cs.custno " & _
                      "and cs.custno  between  " & FromCust & " and   " & _
                          ToCust & "  union all " & _
                      "  select cs.custno, cs.spousecode, cs.branchcode, cs.spousename, cs.custid,  " & _
                      " cs.relation,r.descr as RelName, cs.dateofbirth " & _
                      " from customerspouse cs , Relation r where cs.relation = r.code and cs.custno " & _
                      " between  " & FromCust & " and   " & ToCust & " ) cs " & _
                      " where a.customernumber = cs.custid and " & _
                      "cs.branchcode  = a.branchcode " & _
                      " and UPPER(a.currencycode) = UPPER(c.code)  " & _
                      mBranchClause & " group by " & _
                      "custno,cs.spousecode,custid , cs.branchcode, cs.spousename, cs.relation,  " & _
                      " cs.RelName, cs.dateofbirth, a.acno, a.name ,a.currencycode , c.notrate " & _
                      "order by custno ,spousecode "

            Else
                ' This SQL Server form has the same shape, but uses SELECT INTO with money columns
                ' instead of CREATE TABLE AS with Number(19,2). The GROUP BY collapses duplicate
                ' member-account rows in both forms.
                Str = " select cs.custno, cs.spousecode, cs.branchcode, cs.spousename, cs.custid, cs.relation, cs.RelName, " & _
                      "cs.dateofbirth ,a.acno  ,a.name ,a.currencycode , c.notrate ,'" & Replace(Curruncy, "'", "''") & "' as ConvCurr,  cast(0.00 as money) as Credit , " & _
                      " Cast(0.00 as money) as DebitCash , Cast(0.00 as money) as CreditTrf , " & _
                      " cast(0.00 as money) as DebitTrf , " & _
                      " cast(0.00 as money) as CreditClg , " & _
                      " cast(0.00 as money) as DebitClg " & _
                      " Into " & tblDest & " from accounts a,currency c,(select distinct c.code as custno, 0 as spousecode, c.branchcode, " & _
                      "'Head' as Spousename, " & _
                      "  c.code as custid, " & _
                      " 0 as relation ,'Self' as RelName , c.birthdate as dateofbirth " & _
                      "from customer c, " & _
                      " customerspouse cs " & _
                      " where c.code = cs.custno " & _
                      "and cs.custno  between  " & FromCust & " and   " & _
                          ToCust & "  union all " & _
                      "  select cs.custno, cs.spousecode, cs.branchcode, cs.spousename, cs.custid,  " & _
                      " cs.relation,r.descr as RelName, cs.dateofbirth " & _
                      " from customerspouse cs , Relation r where cs.relation = r.code and cs.custno " & _
                      " between  " & FromCust & " and   " & ToCust & " ) cs " & _
                      " where a.customernumber = cs.custid and " & _
                      "cs.branchcode  = a.branchcode " & _
                      " and UPPER(a.currencycode) = UPPER(c.code)  " & _
                      "" & mBranchClause & " group by " & _
                      "custno,cs.spousecode,custid , cs.branchcode, cs.spousename, cs.relation,  " & _
                      " cs.RelName, cs.dateofbirth, a.acno, a.name ,a.currencycode , c.notrate " & _
                      "order by custno ,cs.spousecode "

            End If

            ' Each statement is logged before it runs, so a failing statement can be found in the
            ' log.
            AddToLog("GetFamilyRep", Str)

            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery(Str, True, 180)
            Else
                ExecuteQuery(Str, False, 180)
            End If

            ' A failed load returns Nothing, and the Finally block still drops the scratch table
            ' that was just built.
            If Not oRep.GetReport(9058, RptFileTypeEnum.CrystalReport, True) Then
                Return Nothing
            End If

            ' All six column groups (label, detail field, running total) are hidden first. Each
            ' enabled filter below shows its own three objects again, so columns for unchecked
            ' filters stay hidden even though their zero values remain in the data.
            oRep.m_Report.ReportDefinition.ReportObjects.Item("lblCashCr").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("Credit1").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("SumofTotCashCr1").ObjectFormat.EnableSuppress = True

            oRep.m_Report.ReportDefinition.ReportObjects.Item("lblCashDr").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("DebitCash1").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotCashDr1").ObjectFormat.EnableSuppress = True


            oRep.m_Report.ReportDefinition.ReportObjects.Item("lblTransferCr").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("CreditTrf1").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotCrTrfr1").ObjectFormat.EnableSuppress = True


            oRep.m_Report.ReportDefinition.ReportObjects.Item("lblTransferDr").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("DebitTrf1").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotDrTnfr1").ObjectFormat.EnableSuppress = True


            oRep.m_Report.ReportDefinition.ReportObjects.Item("lblCreditClg").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("CreditClg1").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotCrClg1").ObjectFormat.EnableSuppress = True


            oRep.m_Report.ReportDefinition.ReportObjects.Item("lblDrClg").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("DebitClg1").ObjectFormat.EnableSuppress = True
            oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotDrClg1").ObjectFormat.EnableSuppress = True

            ' Credit sums rows with crdr = 1 and Amount >= CheCashCrAmt. The Oracle correlated
            ' subquery returns no row, and so NULL, for an account without such rows. The outer IN
            ' filter therefore limits the update to accounts that have at least one match, and the
            ' rest keep 0. The threshold applies to each transaction, not to the total. With a
            ' minimum of 5000 and amounts of 3000, 6000 and 7000, Credit becomes 13000.
            If CheCashcr = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    Str = " Update " & tblDest & " a set Credit = " & _
                            " (select NVL(sum(t.amount),0) " & _
                            " from " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheCashCrAmt & " and t.crdr = 1 and t.acno = a.acno  " & _
                            " group by  t.acno) " & _
                            " where a.acno in  (select acno " & _
                            " from  " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >= " & CheCashCrAmt & " and t.crdr = 1) "
                Else
                    ' On SQL Server, derived table M1 sums the qualifying amounts per account that
                    ' is present in the scratch table. The update then joins M1 on acno, so
                    ' accounts without matches are untouched and stay at 0. Rows count only if the
                    ' date falls between the two dates inclusive, status is null or 0, and
                    ' authorised is 1.
                    Str = " Update  " & tblDest & " set Credit = M1.Credit" & _
                            " from " & tblDest & " LD, " & _
                            " (select a.custid ,a.acno ,   " & _
                            "Credit = isnull(sum(t.amount),0) " & _
                            " from  " & tempTranTable & "   t," & tblDest & " a " & _
                            " where a.acno = t.acno  " & _
                            " and T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and IsNull(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheCashCrAmt & " And t.acno = A.acno and t.crdr = 1 " & _
                            " group by  a.custid , a.acno) M1 " & _
                            " Where(m1.acno = ld.acno)"
                End If
                ' Showing the credit column before its update runs makes no difference to the
                ' output, because an update failure throws to the outer Catch.
                oRep.m_Report.ReportDefinition.ReportObjects.Item("lblCashCr").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("Credit1").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("SumofTotCashCr1").ObjectFormat.EnableSuppress = False

                AddToLog("GetFamilyRep", Str)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(Str, True, 180)
                Else
                    ExecuteQuery(Str, False, 180)
                End If

            End If

            ' DebitCash follows the same pattern, taking rows with crdr = 4 and Amount >=
            ' CheCashDrAmt.
            If CheCashDr = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    Str = " Update " & tblDest & " a set DebitCash = " & _
                            " (select NVL(sum(t.amount),0) " & _
                            " from " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheCashDrAmt & " and t.crdr = 4 and t.acno = a.acno  " & _
                            " group by  t.acno) " & _
                            " where a.acno in  (select acno " & _
                            " from  " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >= " & CheCashDrAmt & " and t.crdr = 4) "
                Else
                    Str = " Update  " & tblDest & " set DebitCash = M1.DebitCash" & _
                            " from " & tblDest & " LD, " & _
                            " (select a.custid ,a.acno ,   " & _
                            "DebitCash = isnull(sum(t.amount),0) " & _
                            " from  " & tempTranTable & "   t," & tblDest & " a " & _
                            " where a.acno = t.acno  " & _
                            " and T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and IsNull(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheCashDrAmt & " And t.acno = A.acno and t.crdr = 4 " & _
                            " group by  a.custid , a.acno) M1 " & _
                            " Where(m1.acno = ld.acno)"
                End If

                AddToLog("GetFamilyRep", Str)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(Str, True, 180)
                Else
                    ExecuteQuery(Str, False, 180)
                End If

                ' The three debit-cash objects are shown only after their update has run.
                oRep.m_Report.ReportDefinition.ReportObjects.Item("lblCashDr").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("DebitCash1").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotCashDr1").ObjectFormat.EnableSuppress = False
            End If
            ' CreditTrf takes rows with crdr = 3, filtered against CheTranCrAmt.
            If CheTranCr = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    Str = " Update " & tblDest & " a set CreditTrf = " & _
                            " (select NVL(sum(t.amount),0) " & _
                            " from " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheTranCrAmt & " and t.crdr = 3 and t.acno = a.acno  " & _
                            " group by  t.acno) " & _
                            " where a.acno in  (select acno " & _
                            " from  " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >= " & CheTranCrAmt & " and t.crdr = 3) "
                Else
                    Str = " Update  " & tblDest & " set CreditTrf = M1.CreditTrf" & _
                            " from " & tblDest & " LD, " & _
                            " (select a.custid ,a.acno ,   " & _
                            "CreditTrf = isnull(sum(t.amount),0) " & _
                            " from  " & tempTranTable & " t," & tblDest & " a " & _
                            " where a.acno = t.acno  " & _
                            " and T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and IsNull(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheTranCrAmt & " And t.acno = A.acno and t.crdr = 3 " & _
                            " group by  a.custid , a.acno) M1 " & _
                            " Where(m1.acno = ld.acno)"
                End If

                AddToLog("GetFamilyRep", Str)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(Str, True, 180)
                Else
                    ExecuteQuery(Str, False, 180)
                End If

                ' The transfer-credit label, field and total are shown again.
                oRep.m_Report.ReportDefinition.ReportObjects.Item("lblTransferCr").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("CreditTrf1").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotCrTrfr1").ObjectFormat.EnableSuppress = False

            End If

            ' DebitTrf takes rows with crdr = 6, filtered against CheTranDrAmt.
            If CheTranDr = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    Str = " Update " & tblDest & " a set DebitTrf = " & _
                            " (select NVL(sum(t.amount),0) " & _
                            " from " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheTranDrAmt & " and t.crdr = 6 and t.acno = a.acno  " & _
                            " group by  t.acno) " & _
                            " where a.acno in  (select acno " & _
                            " from  " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >= " & CheTranDrAmt & " and t.crdr = 6) "
                Else
                    Str = " Update  " & tblDest & " set DebitTrf = M1.DebitTrf" & _
                            " from " & tblDest & " LD, " & _
                            " (select a.custid ,a.acno ,   " & _
                            "DebitTrf = isnull(sum(t.amount),0) " & _
                            " from   " & tempTranTable & "  t," & tblDest & " a " & _
                            " where a.acno = t.acno  " & _
                            " and T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and IsNull(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheTranDrAmt & " And t.acno = A.acno and t.crdr = 6 " & _
                            " group by  a.custid , a.acno) M1 " & _
                            " Where(m1.acno = ld.acno)"
                End If
                AddToLog("GetFamilyRep", Str)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(Str, True, 180)
                Else
                    ExecuteQuery(Str, False, 180)
                End If

                ' The transfer-debit objects are shown again. Their names are used exactly as they
                ' appear in the layout.
                oRep.m_Report.ReportDefinition.ReportObjects.Item("lblTransferDr").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("DebitTrf1").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotDrTnfr1").ObjectFormat.EnableSuppress = False

            End If

            ' CreditClg takes rows with crdr = 2, filtered against CheCreditClgAmt. The SQL Server
            ' form joins on acno only once, which gives the same result as the other blocks.
            If chkCreditClg = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    Str = " Update " & tblDest & " a set CreditClg = " & _
                            " (select NVL(sum(t.amount),0) " & _
                            " from " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheCreditClgAmt & " and t.crdr = 2 and t.acno = a.acno  " & _
                            " group by  t.acno) " & _
                            " where a.acno in  (select acno " & _
                            " from  " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >= " & CheCreditClgAmt & " and t.crdr = 2) "
                Else
                    Str = " Update  " & tblDest & " set CreditClg = M1.CreditClg" & _
                            " from " & tblDest & " LD, " & _
                            " (select a.custid ,a.acno ,   " & _
                            "CreditClg = isnull(sum(t.amount),0) " & _
                            " from  " & tempTranTable & " t," & tblDest & " a " & _
                            " where a.acno = t.acno  " & _
                            " and T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and IsNull(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheCreditClgAmt & " " & _
                            " and t.crdr = 2 " & _
                            " group by  a.custid , a.acno) M1 " & _
                            " Where(m1.acno = ld.acno)"
                End If
                AddToLog("GetFamilyRep", Str)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(Str, True, 180)
                Else
                    ExecuteQuery(Str, False, 180)
                End If


                ' The three credit-clearing objects are shown after the update.
                oRep.m_Report.ReportDefinition.ReportObjects.Item("lblCreditClg").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("CreditClg1").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotCrClg1").ObjectFormat.EnableSuppress = False

            End If
            ' DebitClg takes rows with crdr = 5, filtered against CheDebitClgAmt.
            If chkDebitClg = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    Str = " Update " & tblDest & " a set DebitClg = " & _
                            " (select NVL(sum(t.amount),0) " & _
                            " from " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheDebitClgAmt & " and t.crdr = 5 and t.acno = a.acno  " & _
                            " group by  t.acno) " & _
                            " where a.acno in  (select acno " & _
                            " from  " & tempTranTable & " t " & _
                            " where T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and NVL(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >= " & CheDebitClgAmt & " and t.crdr = 5) "
                Else
                    Str = " Update  " & tblDest & " set DebitClg = M1.DebitClg" & _
                            " from " & tblDest & " LD, " & _
                            " (select a.custid ,a.acno ,   " & _
                            "DebitClg = isnull(sum(t.amount),0) " & _
                            " from  " & tempTranTable & " t," & tblDest & " a " & _
                            " where a.acno = t.acno  " & _
                            " and T.Trndate between '" & GetDateStringForSQL(Stdate, False) & "'" & _
                            " And '" & GetDateStringForSQL(EndDate, False) & "' and IsNull(t.status,0) = 0  " & _
                            " and t.authorised = 1  " & _
                            " And t.Amount >=  " & CheDebitClgAmt & " " & _
                            " and t.crdr = 5 " & _
                            " group by  a.custid , a.acno) M1 " & _
                            " Where(m1.acno = ld.acno)"
                End If
                AddToLog("GetFamilyRep", Str)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(Str, True, 180)
                Else
                    ExecuteQuery(Str, False, 180)
                End If

                ' The debit-clearing label, field and total are shown again.
                oRep.m_Report.ReportDefinition.ReportObjects.Item("lblDrClg").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("DebitClg1").ObjectFormat.EnableSuppress = False
                oRep.m_Report.ReportDefinition.ReportObjects.Item("SumoftotDrClg1").ObjectFormat.EnableSuppress = False

            End If


            ' Every row and column is read back, including zero columns for disabled filters,
            ' because the report layout expects the full column set.
            Str = "select * from " & tblDest & " "

            tblReport = New DataTable
            AddToLog("GetFamilyRep", Str)
            ' The result comes back as a DataTable, which is bound to the report below.
            tblReport = OpenDataTable(Str, "", True)

            ' An empty table means no member accounts matched the range or branch. The caller is
            ' told through blnData, and the Finally block still drops the scratch table.
            If tblReport.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' The DataTable is bound to the report's first table, and it replaces whatever source
            ' the layout was designed with.
            oRep.m_Report.Database.Tables(0).SetDataSource(tblReport)
            ' Any error while setting the formula or the text objects is swallowed here, so a
            ' missing object name still lets the report be returned with its data.
            Try
                ' TransCurrRate is a Long. Option Strict Off lets it be assigned to the formula
                ' text as a whole number, so 75 becomes the formula 75.
                oRep.m_Report.DataDefinition.FormulaFields("rate").Text = TransCurrRate

                ' The header objects are looked up by name in the first section of
                ' PageHeaderArea1. gStrRepHeader fills the branch line.
                CType(oRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                ' The title repeats the date range in dd/MMM/yyyy format, the customer range, and
                ' the conversion currency text as the caller passed it.
                CType(oRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Customer Family Report for Transaction Date Between " & Stdate.ToString("dd/MMM/yyyy") & " and " & EndDate.ToString("dd/MMM/yyyy") & " AND Customer No Between " & FromCust & " and " & ToCust & " And All Amount Converted in " & Curruncy & " Currency "

                ' The footer prints the date as dd/MM/yyyy and the time of day in 24-hour HH:mm.
                CType(oRep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "Syatem Date : " & Now.ToString("dd/MM/yyyy") & "    Time : " & TimeOfDay.ToString("HH:mm")
                CType(oRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            ' The success flag is set only after the data has been bound.
            blnData = True
            Return oRep.m_Report

        Catch ex As Exception
            ' Every failure, from SQL execution or report access, is wrapped by LANVOVEXError with
            ' this method and module name and then rethrown.
            Throw LANVOVEXError(ex, "GetFamilyRep", g_modName, True)
        Finally
            ' The Finally block runs on every exit, including the early Return Nothing paths, and
            ' drops the scratch table on both database types.
            If tblDest <> "" Then
                DropTableExist(tblDest, True)
            End If
            ' Only the wrapper reference is cleared. The ReportDocument returned above stays with
            ' the caller.
            oRep = Nothing
        End Try
    End Function

End Class
