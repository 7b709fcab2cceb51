' Builds two Crystal Reports documents for deposit accounts: a fixed and recurring deposit balance
' listing, and a register of customers' tax exemption receipts. Each method loads a numbered
' report template through clsCallReport.GetReport and builds its SQL by string concatenation from
' the caller's ranges. It logs the query, fills a DataTable through OpenDataTable, binds it to the
' report's first table and writes header text objects. The ByRef flag tells the caller whether
' rows were found, and Nothing comes back when the query is empty. For one bank nature, the
' exemption register first fills a uniquely named temporary table of interest totals, which it
' drops in its Finally block.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System.Linq
Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns the balance report for deposits whose account number lies in mdblStAcNo..mdblEnAcNo.
    ''' mintOrderWise picks the extra filter and sort: 2 is a ledger range, 3 an interest rate
    ''' range, 4 a deposit date range, and any other value lists deposits dated on or before
    ''' mvarStDate. mblnAcTotal hides or shows two template sections before the data is bound.
    ''' </summary>
    Public Function GetFDRDBal(ByRef blnData As Boolean, ByVal mintOrderWise As Short, _
          ByVal mdblStAcNo As Double, ByVal mdblEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
          ByVal UserID As String, ByVal TerminalId As Integer, _
          Optional ByVal mlngStLedger As Integer = 0, Optional ByVal mlngEnLedger As Integer = 0, _
          Optional ByVal mcurStRate As Decimal = 0, Optional ByVal mcurEnRate As Decimal = 0, _
          Optional ByVal mvarStDate As Date = Nothing, Optional ByVal mvarEnDate As Date = Nothing, _
          Optional ByVal mblnAcTotal As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mstrSQL As String
        Dim dtmTemp As DataTable = New DataTable
        Dim GridHead As String
        Dim mobjReport As clsCallReport = New clsCallReport
        ' The bal column is deposit amount minus part withdrawal, plus interest amount minus
        ' part-withdrawal due, interest paid, part-withdrawal paid, cumulative tax and
        ' part-withdrawal tax, with each null taken as zero. For example, 10000 deposited, 500
        ' withdrawn, 800 interest, 300 paid and 50 tax gives 9950. Closed deposits (status 9) are
        ' kept only if closed after mvarStDate, so that date filters every mode, not just the date
        ' modes.
        Try

            '## Get Common Report Details
            If Not mobjReport.GetReport(244, EnumClass.RptFileTypeEnum.MDB, True) Then
                ' Template 244 could not be loaded, so the caller gets blnData False and no
                ' document.
                blnData = False
                Return Nothing
            End If

            '## Select Records from DataBase
            mstrSQL = " Select b.AlphaCode Type,a.acno as acn,c.Name,c.ledger, " & _
                      " a.DepositNumber as  depno,a.ReceiptNumber as rcptno, " & _
                      " DepositDate as DepDate,DepositAmount as DepAmt,PeriodMonth as Mon,PeriodDays as Days, " & _
                      " MaturityDate as MatDate,ProvisionDate as ProvDate,MaturityAmount as MatAmt, " & _
                      " InterestPaid as PaidInt,InterestAmount as DueInt,InterestRate as Rate, " & _
                      " c.Acno,interestindicator as intind,interestfrequency as intfreq, " & _
                      " provisionduedate as prvduedt,installmentfrequency as instfreq, " & _
                      " installmentamount as instamt, installmentpaiddate as instpaiddt,installmentduedate as instduedt,penalamount as penalamt, " & _
                      " overduedate as oddate, cummulativetax as cummtax,fiscalamount as fiscamt, " & _
                      " op.alphacode as opr,sp.alphacode as spr,c.authorised, (" & GetIsNullForSQL() & "(depositamount, 0) - " & GetIsNullForSQL() & "(PartWithdrawal, 0)) + " & _
                         "(" & GetIsNullForSQL() & "(InterestAmount, 0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0) - " & GetIsNullForSQL() & "(Interestpaid, 0) - " & GetIsNullForSQL() & "(PartwithdrawalPaid,0) - " & GetIsNullForSQL() & "(CummulativeTax, 0) - " & GetIsNullForSQL() & "(PartwithdrawalTax, 0)) as bal, " & _
                      " b.schemenature,'ACNO' morder, '1' AcTotal, b.Code as groupfield,b.AlphaCode,b.CurrencyCode " & _
                      " from DepositMaster A ,Accounttype b ,Accounts c,users op,users sp " & _
                      " Where UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and b.code = c.Actype and " & _
                      " a.acno = c.acno And a.Scheme = b.Code And c.Operator = op.Code And c.Supervisor = sp.Code " & _
                      " and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (" & GetIsNullForSQL() & "(a.status,0)= 9 and a.closingdate >'" & mvarStDate.ToString(SQLDATEFORMAT(False)) & "' )) " & _
                      " and c.authorised=0 and A.acno Between " & mdblStAcNo & " And " & mdblEnAcNo

            ' The head office code sees every branch; any other branch code restricts rows to that
            ' branch.
            If mBranchCode <> HOBRANCHCODE Then
                mstrSQL &= " and A.branchcode = " & mBranchCode
            End If

            GridHead = "FD RD Balance "

            If mintOrderWise = 2 Then
                ' If either ledger bound is zero or less, no ledger filter and no Order By are
                ' added, and the title stays the bare prefix.
                If mlngEnLedger > 0 And mlngStLedger > 0 Then
                    mstrSQL &= " And c.ledger between " & mlngStLedger & " And " & mlngEnLedger
                    mstrSQL &= " Order By b.code,c.Ledger"
                    GridHead = GridHead & "(Ledger Wise) Ledger Between " & mlngStLedger & " And " & mlngEnLedger
                End If
            ElseIf mintOrderWise = 3 Then
                ' The rate bounds default to 0, so a caller that omits them gets only rows with a
                ' zero rate.
                mstrSQL &= " And A.InterestRate Between " & mcurStRate & " And " & mcurEnRate
                mstrSQL &= " Order By b.code,a.InterestRate"
                GridHead = GridHead & " (Interest Rate Wise) Interest Between " & mcurStRate & " And " & mcurEnRate
            ElseIf mintOrderWise = 4 Then
                ' The same start date also drives the closing-date filter in the base query, so
                ' closed deposits are kept only if closed after the range start.
                mstrSQL &= " And A.DepositDate between '" & GetDateStringForSQL(mvarStDate, False) & "' And '" & GetDateStringForSQL(mvarEnDate, False) & "' Order By b.code,A.DepositDate"
                GridHead = GridHead & " (Deposit Date Wise) Deposit Date Between '" & GetDateStringForSQL(mvarStDate, False) & "' And " & GetDateStringForSQL(mvarEnDate, False)
            Else
                ' In the default mode mvarStDate works as an as-on date, and rows are sorted by
                ' scheme, account and deposit number.
                mstrSQL &= " And A.DepositDate <='" & GetDateStringForSQL(mvarStDate, False) & "' Order By b.code,b.AlphaCode,a.acno,a.depositnumber"
            End If

            ' The account range is added to the title in every mode, after any mode-specific text.
            GridHead = GridHead & ", A/c No Between " & mdblStAcNo & " And " & mdblEnAcNo
            ' The exact SQL is logged before it runs, so a failing statement can be read from the
            ' log.
            AddToLog("GetFDRDBal", mstrSQL)
            dtmTemp = OpenDataTable(mstrSQL, "", True)
            ' With no matching rows the caller gets blnData False and Nothing instead of an empty
            ' report.
            If dtmTemp.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            With mobjReport
                ' Errors here are swallowed. A failure in the section or text-object calls does
                ' not stop the method, and it still returns the report with blnData True.
                Try
                    ' Areas(2) and Areas(6) are positional indexes into the template, so
                    ' reordering the template's areas changes what gets hidden.
                    If mblnAcTotal Then
                        .m_Report.ReportDefinition.Areas(2).Sections(0).SectionFormat.EnableSuppress = True
                        .m_Report.ReportDefinition.Areas(6).Sections(0).SectionFormat.EnableSuppress = True
                    ElseIf Not mblnAcTotal Then
                        .m_Report.ReportDefinition.Areas(2).Sections(0).SectionFormat.EnableSuppress = False
                        .m_Report.ReportDefinition.Areas(6).Sections(0).SectionFormat.EnableSuppress = False
                    End If
                    .m_Report.Database.Tables(0).SetDataSource(dtmTemp)
                    CType(.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User ID : " & UserID & "/" & Trim(TerminalId)
                    ' This report stamps the machine clock's date, whereas the exemption register
                    ' stamps the working date.
                    CType(.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GridHead
                Catch ex As Exception
                End Try
            End With
            blnData = True
            Return mobjReport.m_Report
        Catch ex As Exception
            ' Any other failure is wrapped with the method and module name and rethrown.
            Throw LANVOVEXError(ex, "GetFDRDBal", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the tax exemption register for customers mdblStCust..mdblEnCust whose receipt date
    ''' falls in mvarStDate..mvarEnDate. mintRepNo 14317 and 14318 pick the title and which header
    ''' columns show; any other value leaves the title beginning with the customer range. detSumm is
    ''' echoed as a constant column for the template, and iTCode above zero filters customers by
    ''' that code.
    ''' </summary>
    Public Function getExecemptionRegister(ByRef blndata As Boolean, ByVal mintRepNo As Short, ByVal mdblStCust As Integer, ByVal mdblEnCust As Integer, ByVal mvarStDate As DateTime, ByVal mvarEnDate As DateTime, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
            ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal iTCode As Short = 0, Optional ByVal detSumm As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Function to Get Execemption Register
        Dim dtmTemp As DataTable = New DataTable
        Dim mstrSQL As String
        Dim mobjReport As clsCallReport = New clsCallReport
        Dim sqlstr As StringBuilder
        Dim GridHead As String
        Dim rowCount As Integer
        Dim WholeSelection As String = ""
        Dim SelectionTitle As String = ""
        Dim strHeader As String = ""
        Dim objDb As New clsSqlServer
        Dim sqlstrTmp As StringBuilder = New StringBuilder
        Dim tmpExcemption As String = ""
        ' The bank nature decides whether exempt interest is rebuilt from transactions or read
        ' from the deposit master.
        Dim BankNature As Short = getBankNature()

        Try
            '## Get Common Report Details
            If Not mobjReport.GetReport(247, EnumClass.RptFileTypeEnum.MDB, True) Then Exit Function
            ' This path totals interest postings per deposit into a temporary table, which the
            ' final query then joins.
            If BankNature = 20 Then
                If DBType = 2 Then
                    ' The table name gets a time and random suffix so concurrent runs do not
                    ' collide. For DBType 2 any existing table with that name is dropped first.
                    tmpExcemption = "TmpFDTDSCerti" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                    DropTableExist(tmpExcemption, True)
                Else
                    ' The # prefix makes it a SQL Server session temporary table.
                    tmpExcemption = "#TmpFDTDSCerti" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                End If

                ' Each row sums the posted amounts for one branch, account and deposit. A
                ' correlated subquery totals the reversal entries in the same date window
                ' (particulars matching the two reversal patterns, CrDr above 4) as
                ' ExcessIntDebit.
                Dim mMonthSelect As String = "select m.branchcode,m.acno,m.depositnumber,SUM(m.amount) as amount, " & _
                               "(select sum(amount) from  MonthlyTrnView m1 where m1.acno=m.acno and m1.depositnumber=m.DepositNumber and m1.auto>0 and  (m1.particulars like '%Int Rev to PL%' or m1.particulars like '%Reversal of Excess Interest%') and m1.CrDr>4 and (m1.status=0 or m1.status is null) and m1.authorised=1  and m1.trndate between  '" & mvarStDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mvarEnDate.ToString(SQLDATEFORMAT(False)) & "' and  m1.vouchertype <> 75) as ExcessIntDebit "
                ' DBType 1 creates the table with SELECT INTO; other types use CREATE TABLE AS.
                If DBType = 1 Then
                    sqlstrTmp.Append(" " & mMonthSelect & " into " & tmpExcemption & " from MonthlyTrnView m, Accounts A, AccountType at ")
                Else
                    sqlstrTmp.Append(" Create Table " & tmpExcemption & " as " & mMonthSelect & " from MonthlyTrnView m, Accounts A, AccountType at ")
                End If

                ' Only postings with CrDr up to 3 and type 21 or 26 count. They must be on
                ' non-closed accounts of base type 6 with scheme nature F, with a positive deposit
                ' number, for customers in range.
                sqlstrTmp.Append(" where m.crdr<=3 and m.type in (21,26) and m.acno=a.acno and m.branchcode=a.branchcode and m.auto > 0 and a.actype=at.code and a.currencycode=at.currencycode and at.basetype=6 and at.schemenature='F' " & _
                               IIf(mBranchCode <> HOBRANCHCODE, " and a.branchcode = " & mBranchCode, "") & " and  " & _
                               GetIsNullForSQL() & " (a.status,0) <> 9 and m.DepositNumber > 0 " & _
                               " and a.customernumber  between " & mdblStCust & " and " & mdblEnCust)
                sqlstrTmp.Append(" and (m.status=0 or m.status is null) and m.authorised=1  and m.trndate between  '" & mvarStDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mvarEnDate.ToString(SQLDATEFORMAT(False)) & "'  ")
                sqlstrTmp.Append(" and  m.vouchertype <> 75 Group by m.acno,m.depositnumber,m.branchcode")
                ' A second block reads dailytransactions with the same filters. UNION ALL keeps
                ' both sources, so a deposit can have one row from each; these are added together
                ' in the final query.
                sqlstrTmp.Append(" Union all ")
                sqlstrTmp.Append(" select m.branchcode,m.acno,m.depositnumber,SUM(m.amount) as amount, " & _
                           "(select sum(amount) from  dailytransactions m1 where m1.acno=m.acno and m1.depositnumber=m.DepositNumber and m1.auto>0 and  (m1.particulars like '%Int Rev to PL%' or m1.particulars like '%Reversal of Excess Interest%') and m1.CrDr>4 and (m1.status=0 or m1.status is null) and m1.authorised=1  and m1.trndate between  '" & mvarStDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mvarEnDate.ToString(SQLDATEFORMAT(False)) & "' and  m1.vouchertype <> 75) as ExcessIntDebit " & _
                           " from dailytransactions m, Accounts A, AccountType at ")

                sqlstrTmp.Append(" where  m.crdr<=3 and m.type in (21,26) and m.acno=a.acno and m.branchcode=a.branchcode and m.auto > 0 and a.actype=at.code and a.currencycode=at.currencycode and at.basetype=6 and at.schemenature='F' " & _
                               IIf(mBranchCode <> HOBRANCHCODE, " and a.branchcode = " & mBranchCode, "") & " and  " & _
                               GetIsNullForSQL() & " (a.status,0) <> 9 and m.DepositNumber > 0 " & _
                               " and a.customernumber  between " & mdblStCust & " and " & mdblEnCust)
                sqlstrTmp.Append(" and (m.status=0 or m.status is null) and m.authorised=1  and m.trndate between  '" & mvarStDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mvarEnDate.ToString(SQLDATEFORMAT(False)) & "'  ")
                sqlstrTmp.Append(" and  m.vouchertype <> 75 Group by m.acno,m.depositnumber,m.branchcode ")
                ' The statement must complete before the main query reads the table, and it is
                ' given 180 as its last argument.
                If DBType = 2 Then
                    ExecuteQuery(sqlstrTmp.ToString(), True, 180)
                Else
                    ExecuteQuery(sqlstrTmp.ToString(), False, 180)
                End If

                ' intExemptAmount is each deposit's summed amount minus its summed excess debits.
                ' For example, a monthly row of 1200 with 200 excess plus a daily row of 300 with
                ' null excess gives 1500 - 200 = 1300. Only the highest-Auto authorised,
                ' non-cancelled exemption received in range after the deposit date is joined, and
                ' deposits closed on or after the start date stay in.
                mstrSQL = "select " & detSumm & " detSumm,a.CustomerNumber, b.acno,d.depositNumber,c.pan,b.Name,d.depositdate,d.maturitydate,Depositamount,m.intExemptAmount as Interestamount," & _
                           "a.fifteenHRecDate,a.exemptionreason, " & _
                           " op.AlphaCode as OPR,sp.AlphaCode as SPR,i.Descr,case d.status when  9 then 'Closed' " & _
                           " when 1 then 'Operative' end StatusDescr " & _
                           " from tdsexemption a left Outer Join incomeTax i on a.IsFifteenHRec = i.Code and i.LangId = 'EN-US',accounts b,users op,users sp  , " & _
                           " customer c, Depositmaster d left outer join (select m.AcNo,m.Depositnumber,SUM(m.Amount)-SUM(" & GetIsNullForSQL() & "(ExcessIntDebit,0)) as intExemptAmount From " & tmpExcemption & " m" & _
                           " Group by m.AcNo,m.Depositnumber) m on d.AcNo=m.acno and d.depositnumber=m.depositnumber where (" & GetIsNullForSQL() & "(d.status,0)<>9 or (d.status=9 and d.closingdate>='" & mvarStDate.ToString(SQLDATEFORMAT(False)) & "')) and " & _
                           "a.Auto=(select max(te.auto) from tdsexemption te where te.CustomerNumber=a.CustomerNumber and te.fifteenHRecDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' and d.depositdate < te.fifteenHRecDate And te.Operator = op.Code And te.supervisor = sp.code And " & GetIsNullForSQL() & "(te.status,0) <> 9  and te.isauthorised=1)  and a.customernumber = c.code and a.customernumber = b.customernumber  And a.Operator = op.Code And a.supervisor = sp.code And " & _
                           GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(b.status,0)<>9 and b.acno = d.acno and a.isauthorised=1 "

            Else
                ' Other bank natures take InterestAmount straight from the deposit master, with no
                ' temporary table.
                mstrSQL = "select " & detSumm & " detSumm,a.CustomerNumber, b.acno,d.depositNumber,c.pan,b.Name,d.depositdate,d.maturitydate,Depositamount,Interestamount," & _
                           "a.fifteenHRecDate,a.exemptionreason, " & _
                           " op.AlphaCode as OPR,sp.AlphaCode as SPR,i.Descr,case d.status when  9 then 'Closed' " & _
                           " when 1 then 'Operative' end StatusDescr " & _
                           " from tdsexemption a left Outer Join incomeTax i on a.IsFifteenHRec = i.Code and i.LangId = 'EN-US',accounts b,users op,users sp  ," & _
                           " Depositmaster d,customer c Where a.customernumber = c.code and a.customernumber = b.customernumber And " & _
                           " a.Operator = op.Code And a.supervisor = sp.code And " & _
                           GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(b.status,0)<>9 and b.acno = d.acno and a.isauthorised=1 "
            End If

            ' A zero iTCode skips the income tax code filter.
            If iTCode > 0 Then
                mstrSQL = mstrSQL & " and c.itcode=" & iTCode
            End If

            ' The customer and receipt date ranges apply on both paths.
            mstrSQL = mstrSQL & " and b.CustomerNumber between " & mdblStCust & " and " & mdblEnCust & " and a.fifteenHRecDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' "
            If mBranchCode <> HOBRANCHCODE Then
                mstrSQL = mstrSQL & " and b.branchcode = " & mBranchCode
            End If
            ' Only deposits opened before the exemption receipt date are listed.
            mstrSQL = mstrSQL & " and d.depositdate < a.fifteenHRecDate "
            mstrSQL = mstrSQL & " order by a.CustomerNumber "

            Try
                ' Both template changes are inside a Try that ignores failures, so a missing
                ' report object does not stop the report.
                If mintRepNo = 14317 Then
                    GridHead = "15H Receive Register "
                    CType(mobjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text18"), TextObject).Text = "15H Rec Dt"
                    mobjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4").ObjectFormat.EnableSuppress = True
                    mobjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("exemptionreason1").ObjectFormat.EnableSuppress = True

                ElseIf mintRepNo = 14318 Then
                    GridHead = "Exemption Register "
                    CType(mobjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text18"), TextObject).Text = "Exemption Rec Dt"
                    mobjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4").ObjectFormat.EnableSuppress = False
                    mobjReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("exemptionreason1").ObjectFormat.EnableSuppress = False
                End If
            Catch ex As Exception

            End Try
            ' The dates in the title are formatted day first, separately from the SQL date
            ' strings.
            GridHead = GridHead & " For Customer No : " & mdblStCust & " To " & mdblEnCust & ", Rec Date : " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")
            AddToLog("getExecemptionRegister", mstrSQL)
            dtmTemp = OpenDataTable(mstrSQL, "", True)
            rowCount = dtmTemp.Rows.Count
            ' As in the balance report, an empty result returns Nothing with blndata False.
            If rowCount <= 0 Then
                blndata = False
                Return Nothing
            End If

            With mobjReport
                .m_Report.Database.Tables(0).SetDataSource(dtmTemp)

                Try
                    CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                    CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = GridHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The stamped system date is the working date, but the time comes from the
                    ' machine clock.
                    CType(.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try

            End With
            blndata = True
            Return mobjReport.m_Report
        Catch ex As Exception
            ' Errors are wrapped with a method name spelled differently from the actual method
            ' name.
            Throw LANVOVEXError(ex, "getExcemptionRegister", g_modName, True)
        Finally
            ' This runs on every exit from the Try, including the early template exit and the
            ' empty-result return.
            DropTableExist(tmpExcemption, True)
        End Try
    End Function
End Class
