' Builds the cash management details report: branch cash totals per currency first, then one row
' per teller with balances and note and coin counts, bound to a Crystal report document. Report
' 10278 is loaded first, and only when it loads is the branch query built. That query runs into a
' temporary table whose name and SQL form depend on DBType, and the teller query then reads the
' table back through alias p. The teller rows are bound to the report, three page header texts are
' filled, and the document is returned with blnData True. The temporary table is shared by both
' queries and is dropped in Finally on every exit, errors included.
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math


Partial Public Class clsReport4
    Inherits clsCommon
    'this is used in Cash management details report
    Public Function GetCashManagementDetails(ByRef blnData As Boolean, ByVal CurrencyCode As String, _
                                         ByVal FromBranchCode As Double, ByVal ToBranchCode As Double, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tab As New DataTable
        ' rep loads the report file in GetReport; its m_Report is the document that later receives
        ' the teller rows and header texts and is returned to the caller.
        Dim rep As New clsCallReport
        Dim str As String
        Dim dt As DataTable
        ' Holds the branch range and currency conditions for the branch query, so it may only use
        ' the aliases b and cy that the query defines.
        Dim BranchWhere As String
        Dim Wherecriteria As String = ""
        Dim DsResult As New DataTable
        ' Starts empty, so without a range the teller query keeps every branch that has a row in
        ' the temp table.
        Dim BranchWhere2 As String
        Dim Title As String
        ' One name is used in three places: as the branch query's target, as alias p in the teller
        ' query, and in the Finally drop, so all three must see the same value.
        Dim tempTable As String
        Dim Query As String
        ' Both filters start empty, so with no branch range and currency "0" the branch query gets
        ' no extra conditions beyond its joins.
        BranchWhere = ""
        BranchWhere2 = ""
        Title = ""

        ' DBType 1 uses a session-local # table with isnull and SELECT INTO. DBType 2 uses NVL and
        ' CREATE TABLE AS on a named table, so the two query texts must stay in step.
        If Me.DBType = 1 Then
            ' A # table is private to its session, so this fixed name does not clash between runs
            ' on different connections.
            tempTable = "#TmpForDenomation"
        Else
            ' Format "N" gives 32 hex digits with no hyphens, and the first 14 are kept, so the
            ' name is the 16-character prefix plus 14 characters, 30 in all. The random part keeps
            ' concurrent runs from sharing one named table.
            tempTable = "TmpForDenomation" & Guid.NewGuid().ToString("N").Substring(0, 14)
            ' CREATE TABLE AS fails if the table already exists, so any leftover copy is dropped
            ' first.
            DropTableExist(tempTable, True)
        End If
        ' tempTable is assigned before Try, so the Finally drop always has a name to work with,
        ' even when the first statement inside fails.
        Try
            ' Single quotes are doubled so the code stays inside the quoted SQL literal it is
            ' placed in.
            CurrencyCode = Replace(CurrencyCode, "'", "''")
            ' The range is applied only when both ends are non-zero. Otherwise every branch is
            ' included and the title carries no range.
            If FromBranchCode <> 0 And ToBranchCode <> 0 Then
                ' BETWEEN is inclusive, so From 101 To 105 covers branches 101 through 105.
                BranchWhere = " and b.Code between  " & FromBranchCode & " and " & ToBranchCode & " "
                ' This copy of the range uses alias u for the teller query, because BranchWhere is
                ' tied to aliases b and cy.
                BranchWhere2 = " and u.branchcode between  " & FromBranchCode & " and " & ToBranchCode & " "
                ' The Double codes concatenate as plain numbers, so From 101 To 105 gives the
                ' title "Cash Manangement Details For From 101 Branch To 105".
                Title = "Cash Manangement Details For From " & FromBranchCode & " Branch To " & ToBranchCode
            Else
                Title = "Cash Manangement Details "
            End If
            ' "0" means all currencies. The column is upper-cased but the given code is not, so
            ' only an upper-case code can match.
            If CurrencyCode <> "0" Then
                ' The currency condition joins BranchWhere only, so it narrows the branch query.
                ' The teller query gets its own copies of the same test, built with IIf on
                ' CurrencyCode and applied to the aliases d, c and a.
                BranchWhere = BranchWhere & " and UPPER(cy.code) = '" & CurrencyCode & "'"
            End If

            ' The query is built only when report 10278 loads as a Crystal file.
            If rep.GetReport(10278, EnumClass.RptFileTypeEnum.CrystalReportFile, True) = True Then
                ' The outer select yields one row per dailytransactions row, but every selected
                ' column depends only on branch and currency, so DISTINCT reduces it to one row
                ' per branch and currency. A branch or currency with no dailytransactions row gets
                ' no temp row, even with a GL opening balance. Receipts sum crdr 1 rows and
                ' payments sum crdr 4 rows. Both count only authorised, non-zero rows with status
                ' 0 or null, type 1 to 25, and voucher type other than 1038.
                If Me.DBType = 2 Then
                    ' ClosingBal is OpeningBal + Receipt - Payments, each computed inline. For
                    ' example, a GL opening balance of -5000 becomes OpeningBal 5000; with Receipt
                    ' 2000 and Payments 1500 this gives ClosingBal 5500. The three subqueries must
                    ' keep the same filters or the closing figure stops matching its parts.
                    Query = " Create Table  " & tempTable & " AS " & _
       " select distinct b.code, " & _
       " b.Name, " & _
       "0 as Teller, " & _
       " (select   NVL(Sum(bg.openingbalance),0)*-1  " & _
       " from branchglpl bg  " & _
       " where bg.acno =  " & _
       " (select glaccountnumber from accounttype  " & _
       " where(code = 1 And CurrencyCode = dt.CurrencyCode) " & _
       " and bg.BranchCode = dt.branchCode and  currencyCode = cy.code " & _
       " )) OpeningBal , " & _
       " " & _
       " (select NVL(sum(d.CurrencyAmount),0) as  totalreceipt from dailytransactions d   " & _
       " where(d.crdr = 1 And NVL(d.status, 0) = 0) " & _
       " and d.Type > 0 And d.Type < 26 and d.vouchertype  <>1038 and d.authorised=1  " & _
       " and d.Currencyamount  <>0 and d.CurrencyCode = dt.CurrencyCode and   d.branchCode = dt.branchCode) " & _
      " Receipt ,   " & _
      " (select NVL(sum(d.CurrencyAmount),0) as totalpayment  from dailytransactions d where d.crdr=4   " & _
      " and NVL(d.status,0)=0 and d.Type > 0 And   d.Type < 26 and d.vouchertype<>1038 and d.authorised=1  " & _
      " and d.Currencyamount<>0 and d.CurrencyCode =   dt.CurrencyCode and d.branchCode = dt.branchCode )   Payments  , " & _
      " ((select NVL(Sum(bg.openingbalance),0) " & _
      " *-1 from branchglpl bg  " & _
      " where bg.acno = (select glaccountnumber  " & _
      " from accounttype where code=1 and CurrencyCode = dt.CurrencyCode  " & _
      " and bg.BranchCode = dt.branchCode and currencyCode = cy.code ))  +  " & _
      " (select NVL(sum(d.CurrencyAmount),0) as totalreceipt  from dailytransactions d  " & _
      " where d.crdr=1 and NVL(d.status,0)  =0" & _
      " and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and  d.authorised = 1" & _
      " And d.Currencyamount <> 0 And d.CurrencyCode  = dt.CurrencyCode and d.branchCode = dt.branchCode) - " & _
      "   (select NVL(sum(d.CurrencyAmount),0) as totalpayment  " & _
      " from dailytransactions d where d.crdr=4  " & _
      " and NVL(d.status,0)=0 " & _
      " and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and  " & _
      " d.authorised=1  " & _
      " and d.Currencyamount<>0 and d.CurrencyCode =  dt.CurrencyCode and d.branchCode = dt.branchCode ) )  ClosingBal ,     " & _
      "0 BranchLimit , 0 ExcessBal ,cy.code as Currencycode  " & _
      "  from dailytransactions dt ,BranchMaster b ,currency cy   " & _
      " Where(dt.branchCode = b.code And cy.code = dt.CurrencyCode)  " & BranchWhere & "  order by b.code "

                Else
                    ' INTO after the select list creates the table from the result. The columns
                    ' and filters match the DBType 2 text one for one; only isnull and the alias =
                    ' expression form differ. Teller, BranchLimit and ExcessBal are always zero
                    ' here and pass through p into each teller row.
                    Query = " select distinct b.code, " & _
       " b.Name, " & _
       "Teller = 0, " & _
       " OpeningBal =(select   isnull(Sum(bg.openingbalance),0)*-1  " & _
       " from branchglpl bg  " & _
       " where bg.acno =  " & _
       " (select glaccountnumber from accounttype  " & _
       " where(code = 1 And CurrencyCode = dt.CurrencyCode) " & _
       " and bg.BranchCode = dt.branchCode and  currencyCode = cy.code " & _
       " )), " & _
       " Receipt =  (select isnull(sum(d.CurrencyAmount),0) as  totalreceipt from dailytransactions d   " & _
       " where(d.crdr = 1 And IsNull(d.status, 0) = 0) " & _
       " and d.Type > 0 And d.Type < 26 and d.vouchertype  <>1038 and d.authorised=1  " & _
       " and d.Currencyamount  <>0 and d.CurrencyCode = dt.CurrencyCode and   d.branchCode = dt.branchCode) ,   " & _
      "Payments =  " & _
      " (select isnull(sum(d.CurrencyAmount),0) as totalpayment  from dailytransactions d where d.crdr=4   " & _
      " and IsNull(d.status,0)=0 and d.Type > 0 And   d.Type < 26 and d.vouchertype<>1038 and d.authorised=1  " & _
      " and d.Currencyamount<>0 and d.CurrencyCode =   dt.CurrencyCode and d.branchCode = dt.branchCode )  , " & _
      " ClosingBal = (" & _
      "(select isnull(Sum(bg.openingbalance),0) " & _
      " *-1 from branchglpl bg  " & _
      " where bg.acno = (select glaccountnumber  " & _
      " from accounttype where code=1 and CurrencyCode = dt.CurrencyCode  " & _
      " and bg.BranchCode = dt.branchCode and currencyCode = cy.code ))  +  " & _
      " (select isnull(sum(d.CurrencyAmount),0) as totalreceipt  from dailytransactions d  " & _
      " where d.crdr=1 and IsNull(d.status,0)  =0" & _
      " and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and  d.authorised = 1" & _
      " And d.Currencyamount <> 0 And d.CurrencyCode  = dt.CurrencyCode and d.branchCode = dt.branchCode) - " & _
      "   (select isnull(sum(d.CurrencyAmount),0) as totalpayment  " & _
      " from dailytransactions d where d.crdr=4  " & _
      " and IsNull(d.status,0)=0 " & _
      " and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and  " & _
      " d.authorised=1  " & _
      " and d.Currencyamount<>0 and d.CurrencyCode =  dt.CurrencyCode and d.branchCode = dt.branchCode ) )," & _
      "    BranchLimit = 0,ExcessBal = 0,cy.code as Currencycode into " & tempTable & "  " & _
      "  from dailytransactions dt ,BranchMaster b ,currency cy   " & _
      " Where(dt.branchCode = b.code And cy.code = dt.CurrencyCode)  " & BranchWhere & "  order by b.code "
                End If
            End If

            ' The branch query text is logged before it runs, so the exact statement for this call
            ' can be read back from the log.
            AddToLog("GetInspectionReport", Query)
            ' A String declared without a value is Nothing, and in Visual Basic Nothing = "" is
            ' True. So when the report file fails to load and no query is built, this exits with
            ' no data.
            If Query = "" Then
                blnData = False
                Return Nothing
            End If
            ' The temp table must be created and filled here, before the teller query runs,
            ' because that query reads it as p. Both calls pass 180; only the second argument
            ' changes with DBType.
            If Me.DBType = 2 Then
                ExecuteQuery(Query, True, 180)
            Else
                ExecuteQuery(Query, False, 180)
            End If

            ' One row per teller, from cashieraccounts, users and the teller GL account. It joins
            ' to the branch row in the temp table by branch code and currency, so each teller row
            ' carries its branch's totals. A teller whose branch or currency has no temp row is
            ' dropped.
            str = "  select distinct p.OpeningBal,p.Receipt,p.Payments,p.ClosingBal, P.Name as BrnachName, " & _
      " p.Teller,p.BranchLimit,p.ExcessBal  , a.CurrencyCode, a.BranchCode, m.TELLERGLAcno,a.name  " & _
      " ,u.code,   " & _
      " (select  " & GetIsNullForSQL() & "(sum(d.Amount),0) as " & _
      " Receipt from  Dailytransactions " & _
      " d where type  = 1  and crdr = 4  " & _
      " and Status = 0 and Authorised = 1  " & _
      " and d.BranchCode = u.BranchCode  and  " & _
      " d.acno = a.acno And d.currencycode " & _
      " = a.currencyCode   " & _
      "   " & _
      IIf(CurrencyCode = "0", "", " and UPPER(d.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "   " & _
      "   " & _
      " ) Receipt ,  " & _
      "  (select     " & _
      "  " & GetIsNullForSQL() & "(sum(d.Amount),0) as Payments from  " & _
      " Dailytransactions d  where type  = 1   " & _
      " and crdr = 1 and Status = 0   and Authorised " & _
      " = 1  and d.BranchCode = u.BranchCode  and  " & _
      " d.currencycode = a.currencyCode " & _
      "  " & _
      IIf(CurrencyCode = "0", "", " and UPPER(d.CurrencyCode)  = '" & CurrencyCode & "' ") & _
      "  " & _
      "  " & _
      " and d.acno = a.acno ) Payments ,   " & _
      " (select  " & _
      " " & GetIsNullForSQL() & "(sum(c.OpeningBalance),0) from Cashier  c where  " & _
      " c.BranchCode = u.BranchCode And C.code = u.code " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      " 	   " & _
      " ) OpeningBal ,      " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.ClosingBalance),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      "  " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "   " & _
      " )  " & _
      " ClosingBal , " & _
      " " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C10000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC10000 , " & _
      "   " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C10000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 10000) TotalAmountC10000 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C5000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      "  )  " & _
      " NumberC5000 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C5000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 5000)  TotalAmountC5000 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C2000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC2000 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C2000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 2000) TotalAmountC2000 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C1000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      " " & _
      " )  " & _
      " NumberC1000 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C1000),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 1000) TotalAmountC1000 , " & _
      " " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C500),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      "  NumberC500 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C500),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 500) " & _
      " TotalAmountC500 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C200),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC200 , " & _
      "   " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C200),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code   " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 200) " & _
      " TotalAmountC200 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C100),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) " & _
      " NumberC100  , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C100),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 100) " & _
      " TotalAmountC100 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C50),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC50 , " & _
      "   " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C50),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      "  ) * 50)  " & _
      " TotalAmountC50 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C25),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC25 , " & _
      "   " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C25),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 25) " & _
      " TotalAmountC25 , " & _
      "   " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C20),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC20 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C20),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      "  ) * 20) " & _
      " TotalAmountC20 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C10),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      " " & _
      " )  " & _
      " NumberC10 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C10),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 10) " & _
      " TotalAmountC10 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C5),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC5 , " & _
      "   " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C5),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 5) " & _
      " TotalAmountC5 , " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C2),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC2 , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C2),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code   " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 2) " & _
      " TotalAmountC2 ,  " & _
      " " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C1),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " NumberC1, " & _
      " " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C1),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 1)  " & _
      " TotalAmountC1, " & _
      "  " & _
      " (select  " & _
      GetIsNullForSQL() & "(sum(c.C1),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " )  " & _
      " Numbercoins , " & _
      "  " & _
      " ((select  " & _
      GetIsNullForSQL() & "(sum(c.C1),0) " & _
      " from Cashier  c where c.BranchCode = u.BranchCode    " & _
      " and C.code = u.code  " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(c.CurrencyCode) = '" & CurrencyCode & "' ") & _
      "  " & _
      " ) * 1) TotalAmountcoins " & _
      " from users u ,Accounts a ," & tempTable & " p ,cashieraccounts m  where m.TELLERGLAcno = " & _
      " a.acno " & _
      "  " & BranchWhere2 & "   " & _
      " " & _
      IIf(CurrencyCode = "0", "", " and UPPER(a.CurrencyCode) = '" & CurrencyCode & "' ") & _
      " and m.CashierId=u.code " & _
      " and u.branchcode = m.branchCode" & _
      " and u.BranchCode = p.code" & _
      " and  a.CurrencyCode = p.Currencycode "


            ' No teller rows means no report. The caller gets blnData False and Nothing, and must
            ' check before using the result.
            dt = OpenDataTable(str, "", True)
            ' Besides the branch totals from p, each dt row carries data for that teller's code
            ' and branch taken from Cashier: opening and closing balances and a count for each
            ' column from C10000 down to C1. Each count is paired with a TotalAmount column equal
            ' to count times face value, so 4 in C500 gives 2000 and 3 in C25 gives 75. The teller
            ' Receipt sums type 1 rows on the teller's GL account with crdr 4, and Payments sums
            ' crdr 1.
            If dt.Rows.Count = 0 Then
                ' The temp table holds data at this point, but the Finally block still drops it
                ' before control leaves the method.
                blnData = False
                Return Nothing
            End If

            ' The column aliases in the teller query, including the spelling BrnachName, are what
            ' the report file's fields bind to. Renaming an alias leaves that report field empty
            ' or fails the load.
            rep.m_Report.Database.Tables(0).SetDataSource(dt)
            ' ReportObjects returns a general report object. Assigning it to a TextObject succeeds
            ' only when the named object is a text object; otherwise the cast throws and the Catch
            ' rethrows it.
            Dim txtTitle3 As TextObject
            ' Text objects are found by name in the first section of PageHeaderArea1. Renaming
            ' them in the report file breaks these lookups.
            txtTitle3 = rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle")
            ' The title reflects only the branch range. The currency filter is applied to the data
            ' but is not shown in the title.
            txtTitle3.Text = Title

            Dim txtBankName As TextObject
            ' gStrRepHeader is not set in this method, so the bank name printed is whatever value
            ' it holds when the report is built.
            txtBankName = rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName")
            txtBankName.Text = gStrRepHeader

            Dim txtUserId As TextObject
            ' This lookup is the third and last header object. A missing name here fails the whole
            ' call, even though the data is already bound.
            txtUserId = rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId")
            ' The user and terminal print together, e.g. "T01 / 7".
            txtUserId.Text = userid & " / " & terminalid
            ' blnData becomes True only here, after the data is bound and all three header texts
            ' are set. The earlier exits set it to False, and a thrown error leaves it as the
            ' caller passed it.
            blnData = True
            ' The report holds its data through dt, which SetDataSource bound, so dropping the
            ' temp table in Finally after this Return does not empty the returned document.
            Return rep.m_Report
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with this method's name.
            Throw LANVOVEXError(ex, "GetCashManagementDetails", g_modName, True)
        Finally
            ' Finally also runs on both early Return Nothing paths, so the drop happens on every
            ' exit.
            DropTableExist(tempTable.TrimStart("#"c), True)
        End Try

    End Function

End Class
