' Builds Crystal Reports documents for bond interest, government bond commission, RBI bond
' outstanding, branch-wise PPO, pension payment summary and commemorative stock reports, plus two
' small lookups for branch departments and a branch flag. Each report method asks
' clsCallReport.GetReport to load a report definition by numeric id. It then builds a SQL string
' whose null handling, date literals and ordering adapt to the database through GetIsNullForSQL,
' GetDateStringForSQL and DBType, logs it with AddToLog, fills a DataTable through OpenDataTable
' and binds it to the report's first table. Text objects in the page header, and for the two bond
' transaction reports the page footer, are filled from gStrRepHeader, a title and the user and
' terminal. Any exception is wrapped by LANVOVEXError and rethrown, and an empty result jumps to
' the Err label, which skips the final assignments.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Functions.clsGeneral
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Get Bank Wise Bond Interest Report"
    ''' <summary>
    ''' Returns the report for voucher type 72 postings on deposits of accounts whose type has
    ''' scheme nature B and base type 6, within the account, date and amount ranges. blndata becomes
    ''' True only when control reaches the end of the Try block, so with no rows it keeps the
    ''' caller's value and the function returns Nothing.
    ''' </summary>
    Public Function GetBondInterestReport(ByRef blndata As Boolean, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, _
                                       ByVal dtpStDate As Date, ByVal dtpEnDate As Date, _
   ByVal dblStAmt As Decimal, ByVal dblEnAmt As Decimal, _
   ByVal pWDt As Date, ByVal pLoginBranch As Integer, _
   ByVal pLoginUser As Integer, ByVal pLoginTerminal As Integer) As ReportDocument
        Dim strsql As String
        Dim rsTemp As New DataTable
        Dim objRepDef As New clsCallReport
        Dim strTbl As String
        Dim strStmt As String
        Dim strRepTitle As String
        Dim strCols As String
        Dim strCond As String
        Try

            ' A range that starts on the working date reads DailyTransactions; any other start
            ' date reads monthlytransactions together with DailyTransactions. Only the start date is compared, so the end date
            ' never changes which table is read.
            If pWDt = dtpStDate Then
                strTbl = "DailyTransactions"
            Else
                strTbl = "monthlytransactions"
            End If
            ' strStmt only feeds the report title; the SQL filters are built separately below, so
            ' changing one does not change the other.
            strStmt = ", Account Number between " & dblStAcNo & " and " & dblEnAcNo
            strStmt += ", Amount Number between " & dblStAmt & " and " & dblEnAmt
            ' Dates in the title are formatted with the en-US culture, so month abbreviations come
            ' out in English whatever the machine culture.
            strRepTitle = "Bond interest Report for date : " & dtpStDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " to " & dtpEnDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & strStmt
            strRepTitle += ", As On " & pWDt.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US"))
            ' GetReport loads report definition 10063 into objRepDef.m_Report; when it returns
            ' False the query and binding are skipped.
            If objRepDef.GetReport(10063, RptFileTypeEnum.File, True) = True Then

                ' Currency codes are compared through UPPER on both sides, so codes stored in
                ' different case still join.
                ' The column list and the conditions after the table name are shared with the
                ' DailyTransactions half of the union below.
                strCols = "select m.auto, a.acno, a.name as acname, d.depositnumber, d.depositamount, d.depositdate, a.branchcode, a.currencycode, a.actype, at.alphacode, b.name as Branchname, m.amount, m.trndate from "
                ' Transactions are joined to deposits on both account number and deposit number,
                ' so each posting is tied to one deposit of its account.
                strCond = " m, accounts a, depositmaster d, branchmaster b, accounttype at where a.acno = d.acno And m.acno = d.acno And m.depositnumber = d.depositnumber and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.branchcode=b.code and UPPER(at.schemenature)='B' and at.basetype=6 "
                strCond = strCond & " and m.vouchertype=" & 72

                ' Users logged in at a branch other than HOBRANCHCODE see only their own branch's
                ' accounts; the head office sees all branches.
                If pLoginBranch <> HOBRANCHCODE Then
                    strCond = strCond & " and a.branchcode = " & pLoginBranch
                End If

                ' BETWEEN is inclusive at both ends, so a range of 100 to 200 includes accounts
                ' 100 and 200; the same holds for the dates and amounts below.
                strCond = strCond & " and a.acno between " & dblStAcNo & " and " & dblEnAcNo
                strCond = strCond & " and m.trndate between '" & GetDateStringForSQL(dtpStDate, False) & "' and '" & GetDateStringForSQL(dtpEnDate, False) & "' "
                strCond = strCond & " and m.amount between " & dblStAmt & " and " & dblEnAmt
                ' The table name sits between the shared column list and conditions, giving "...
                ' from DailyTransactions m, accounts a, ...".
                strsql = strCols & strTbl & strCond

                ' When monthlytransactions is read, the same query is repeated on
                ' DailyTransactions and combined with UNION, which drops rows identical in every
                ' column; m.auto in the column list keeps separate postings apart.
                If strTbl.Trim.ToUpper = "MONTHLYTRANSACTIONS" Then
                    strsql = strsql & " Union " & strCols & "DailyTransactions" & strCond
                End If
                ' Oracle gets the result-column names without table aliases, other databases get
                ' alias-qualified names; both sort by branch, type, currency, account, deposit,
                ' auto and date.
                If DBType = DataBaseTypeEnum.Oracle Then
                    strsql += " order by branchcode, actype, currencycode, acno, depositnumber, auto, trndate"
                Else
                    strsql += " order by a.BranchCode, a.actype, a.currencycode, a.acno, d.depositnumber, m.auto, m.trndate"
                End If

                ' The SQL is logged before OpenDataTable runs it, so the entry exists even if
                ' execution fails.
                AddToLog("GetBondInterestReport", strsql)

                rsTemp = OpenDataTable(strsql, "", True)

                ' With no rows, control jumps to Err at the end of the Try block, skipping both
                ' blndata = True and the return assignment.
                If rsTemp.Rows.Count <= 0 Then
                    GoTo Err
                End If

                ' The report's first table is bound directly to the DataTable, so column names and
                ' aliases in the query must stay in line with the report's field definitions.
                objRepDef.m_Report.Database.Tables(0).SetDataSource(rsTemp)

                ' Text objects are found by area name, section index and object name, which must
                ' match the report file.
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = strRepTitle
                ' System date and time come from the local clock at generation time, not from the
                ' working date pWDt.
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), TextObject).Text = "User Id : " & pLoginUser & "/" & pLoginTerminal
            End If

            blndata = True
            GetBondInterestReport = objRepDef.m_Report
Err:
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and g_modName, so callers
            ' receive the wrapped error rather than the original.
            Throw LANVOVEXError(ex, "GetBondInterestReport", g_modName, True)
        End Try
    End Function
#End Region

#Region "Get Bank wise Govt Bond Commission report"
    ''' <summary>
    ''' Returns commission postings that have a TrnIncomeLekage row with CommChargesNo 9018 within
    ''' the date range, showing the transaction amount as CommAmt and the TrnIncomeLekage amount as
    ''' TransAmt.
    ''' </summary>
    Public Function GetGovtBondCommissionReport(ByRef blndata As Boolean, ByVal dtpStDate As Date, ByVal dtpEnDate As Date, ByVal pWDt As Date, ByVal pLoginBranch As Integer, _
                                       ByVal pLoginUser As Integer, ByVal pLoginTerminal As Integer) As ReportDocument

        Dim strsql As String
        Dim rsTemp As New DataTable
        Dim objRepDef As New clsCallReport
        Dim strTbl As String
        Dim strStmt As String
        Dim strRepTitle As String
        Try

            ' Same table rule as the bond interest report: only a start date equal to the working
            ' date reads DailyTransactions alone.
            If pWDt = dtpStDate Then
                strTbl = "DailyTransactions"
            Else
                strTbl = "Monthlytransactions"
            End If

            strRepTitle = "Govt. Bond Commission Report for date : " & dtpStDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " to " & dtpEnDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & strStmt
            strRepTitle += ", As On " & pWDt.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US"))
            If objRepDef.GetReport(10064, RptFileTypeEnum.File, True) = True Then

                ' Each transaction is matched to its TrnIncomeLekage row through m.Auto =
                ' I.DailyAuto, and the branch comes from the transaction rather than the account.
                strsql = "select m.auto, a.acno, a.name as acname, m.BranchCode, B.Name as BranchName, a.actype, at.alphacode, at.currencycode, m.trndate, m.Amount CommAmt, I.TrnAmount TransAmt from " & strTbl & " m, accounts a, branchmaster b, accounttype at, TrnIncomeLekage I where a.acno = m.acno and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and m.branchcode=b.code and m.Auto = I.DailyAuto And I.CommChargesNo = " & 9018

                If pLoginBranch <> HOBRANCHCODE Then
                    strsql = strsql & " and m.branchcode = " & pLoginBranch
                End If

                strsql = strsql & " and m.trndate between '" & GetDateStringForSQL(dtpStDate, False) & "' and '" & GetDateStringForSQL(dtpEnDate, False) & "' "

                ' The second SELECT repeats the joins, branch filter and date filter for
                ' DailyTransactions, because a union half does not inherit the first half's
                ' conditions.
                If strTbl.Trim.ToUpper = "MONTHLYTRANSACTIONS" Then
                    strsql = strsql & "Union select m.auto, a.acno, a.name as acname, m.BranchCode, B.Name as BranchName, a.actype, at.alphacode, at.currencycode, m.trndate, m.Amount CommAmt, I.TrnAmount TransAmt from DailyTransactions m, accounts a, branchmaster b, accounttype at, TrnIncomeLekage I where a.acno = m.acno and a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and m.branchcode=b.code and m.Auto = I.DailyAuto And I.CommChargesNo = " & 9018

                    If pLoginBranch <> HOBRANCHCODE Then
                        strsql = strsql & " and m.branchcode = " & pLoginBranch
                    End If

                    strsql = strsql & " and m.trndate between '" & GetDateStringForSQL(dtpStDate, False) & "' and '" & GetDateStringForSQL(dtpEnDate, False) & "' "
                End If

                ' As in the bond interest report, Oracle sorts by bare result-column names and
                ' other databases by alias-qualified ones.
                If DBType = DataBaseTypeEnum.Oracle Then
                    strsql += " order by BranchCode, actype, currencycode, acno, auto, trndate"
                Else
                    strsql += " order by m.BranchCode, a.actype, at.currencycode, a.acno, m.auto, m.trndate"
                End If

                AddToLog("GetGovtBondCommissionReport", strsql)

                rsTemp = OpenDataTable(strsql, "", True)

                ' No rows means a jump to Err, leaving blndata unchanged and the result Nothing.
                If rsTemp.Rows.Count <= 0 Then
                    GoTo Err
                End If

                objRepDef.m_Report.Database.Tables(0).SetDataSource(rsTemp)

                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = strRepTitle
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), TextObject).Text = "User Id : " & pLoginUser & "/" & pLoginTerminal
            End If

            blndata = True
            GetGovtBondCommissionReport = objRepDef.m_Report
Err:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovtBondCommissionReport", g_modName, True)
        End Try
    End Function
#End Region

#Region "get RBI Bond outstanding report"
    ''' <summary>
    ''' Summarises, per account named in BondControl.RBIRecvGLAcno, its opening balance and the
    ''' totals of authorised, status 0 daily transactions split by crdr. mworkingdate appears only
    ''' in the title; neither query filters by date.
    ''' </summary>
    Public Function GetRBIBondOutStanding(ByRef blnData As Boolean, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strSQL, strSQL1 As String
        Dim tblTemp As New DataTable
        Dim tblPara As New DataTable
        Dim objRepDef As New clsCallReport
        Try
            If objRepDef.GetReport(9083, RptFileTypeEnum.File, True) = True Then


                ' Accounts with status 9 are excluded, and a null status counts as 0 and is kept.
                ' Each CASE has no ELSE, so rows on the other side give null and are ignored by
                ' SUM; crdr below 4 goes to RecAmt, above 3 to PayAmt. The outer null replacement
                ' turns an empty sum into 0.
                strSQL = " select b.RBIRecvGLAcno, d.acno,a.name,a.OpeningBalance,  " + GetIsNullForSQL() + "(sum(case  when d.crdr < 4 then d.Amount end),0) RecAmt,  " + GetIsNullForSQL() + "(sum(case  when d.crdr > 3 then d.Amount end),0) PayAmt " _
                   & " from BondControl b,Dailytransactions d,Accounts a   where b.RBIRecvGLAcno = d.Acno and b.RBIRecvGLAcno = a.acno and  d.acno = a.acno and " + GetIsNullForSQL() + "(a.Status,0) <> 9 and d.Status  = 0 and d.authorised = 1 " _
                   & " group by b.RBIRecvGLAcno, d.acno,a.name,a.OpeningBalance "

                AddToLog("GetRBIBondOutStanding", strSQL)

                tblTemp = OpenDataTable(strSQL, "", True)

                ' Unlike the bond transaction reports, this sets blnData to False and the result
                ' to Nothing explicitly before jumping to Err.
                If tblTemp.Rows.Count = 0 Then
                    blnData = False
                    GetRBIBondOutStanding = Nothing
                    GoTo Err
                End If
                objRepDef.m_Report.Database.Tables(0).SetDataSource(tblTemp)


                ' Closing is opening balance plus RecAmt minus PayAmt with nulls as 0, for example
                ' 1000 + 500 - 200 = 1300. OpeningBalance itself is returned as stored, and the
                ' grouping matches the detail query, giving one summary row per BondControl
                ' account.
                strSQL1 = " select a.OpeningBalance as OpeningBalance,  " + GetIsNullForSQL() + " (sum(case  when d.crdr < 4 then d.Amount end),0) RecAmt ,  " + GetIsNullForSQL() + "(sum(case  when d.crdr > 3 then d.Amount end),0) PayAmt ," & vbTab & "  " _
                   & " ( " + GetIsNullForSQL() + "(a.openingBalance,0) + " + GetIsNullForSQL() + " (sum(case  when d.crdr < 4 then d.Amount end),0) - " _
                   & "  " + GetIsNullForSQL() + "(sum(case  when d.crdr > 3 then d.Amount end),0) ) Closing " _
                   & " from BondControl b,Dailytransactions d,Accounts a " _
                   & " where b.RBIRecvGLAcno = d.Acno and b.RBIRecvGLAcno = a.acno and  d.acno = a.acno and " + GetIsNullForSQL() + "(a.Status,0) <> 9 and d.Status  = 0 and d.authorised = 1 " _
                   & " group by b.RBIRecvGLAcno, d.acno,a.name,a.OpeningBalance "

                AddToLog("GetRBIBondOutStanding", strSQL1)

                tblPara = OpenDataTable(strSQL1, "", True)
                ' Failures while binding the subreport or setting header text are swallowed by the
                ' inner Catch, so the report is still returned with whatever was set before the
                ' failure.
                Try
                    objRepDef.m_Report.Subreports("rptRBIBondOutStaSumm").Database.Tables(0).SetDataSource(tblPara)
                    ' mworkingdate is concatenated with the default Date-to-String conversion, so
                    ' its format follows the current culture, unlike the en-US formatting in the
                    ' bond reports.
                    CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "RBI Bond Out Standing as on date " & mworkingdate
                    CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
            End If
            blnData = True
            GetRBIBondOutStanding = objRepDef.m_Report
Err:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRBIBondOutStanding", g_modName, True)
        End Try
    End Function
#End Region

#Region "Branch wise PPO report"
    ''' <summary>
    ''' Lists each pension under a PPO control with its amounts and derived figures for branches
    ''' pFBrCode to pTBrCode inclusive. pMonth appears only in the title, and the query has no ORDER
    ''' BY, so row order is left to the database and the report.
    ''' </summary>
    Public Function GetBranchWisePPO(ByRef blnData As Boolean, ByVal pFBrCode As Integer, ByVal pTBrCode As Integer, ByVal pMonth As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strSQL As String
        Dim tblTemp As New DataTable
        Dim objRepDef As New clsCallReport
        Try
            If objRepDef.GetReport(9084, RptFileTypeEnum.File, True) = True Then

                ' ResiduslBasix is Basic + DA - CommutedAmount and NetPaid adds MedicalAllownce,
                ' each with nulls as 0. For Basic 10000, DA 2000, commuted 3000 and medical 500
                ' these are 9000 and 9500. Basic and CommutedAmount come from pensionMaster, DA
                ' and MedicalAllownce from ppocontrol.
                strSQL = " select p.code as ppoCode,pm.Name,pm.creditAcno,pm.Basic,pm.CommutedAmount,  " _
                                    & " (" + GetIsNullForSQL() + "(pm.Basic,0) + " + GetIsNullForSQL() + "(p.DA,0) - " + GetIsNullForSQL() + "(pm.CommutedAmount,0)) as ResiduslBasix, p.MedicalAllownce,p.da, " _
                                    & " ((" + GetIsNullForSQL() + "(pm.Basic,0) + " + GetIsNullForSQL() + "(p.DA,0) - " + GetIsNullForSQL() + "(pm.CommutedAmount,0)) + " + GetIsNullForSQL() + "(p.MedicalAllownce,0)) as NetPaid,pm.BranchCode,d.code as DepartCode " _
                                    & " from ppocontrol p,pensionMaster pm,departmentMaster d " _
                                    & " where p.code =pm.PPOControlCode and p.DeptCode = d.code   " _
                                    & " and pm.BranchCode between  " & pFBrCode & " and " & pTBrCode & " "
                AddToLog("GetBranchWisePPO", strSQL)

                tblTemp = OpenDataTable(strSQL, "", True)

                If tblTemp.Rows.Count = 0 Then
                    blnData = False
                    GetBranchWisePPO = Nothing
                    GoTo Err
                End If

                objRepDef.m_Report.Database.Tables(0).SetDataSource(tblTemp)

                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Branch Wise PPO Report As Month " & pMonth & " as on date " & mworkingdate
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            End If
            blnData = True
            GetBranchWisePPO = objRepDef.m_Report
Err:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchWisePPO", g_modName, True)
        End Try
    End Function
#End Region

#Region "Get Pension Payment Summary"
    ''' <summary>
    ''' The main report totals NetPaid per branch, and the subreport splits the same total by branch
    ''' and department. pMonth appears only in the title; neither query filters by date or month.
    ''' </summary>
    Public Function GetPensionPaymentSumm(ByRef blnData As Boolean, ByVal pMonth As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strSQL, strSQL1 As String
        Dim tblTemp, tblPara As New DataTable
        Dim objRepDef As New clsCallReport
        Try
            If objRepDef.GetReport(9085, RptFileTypeEnum.File, True) = True Then

                ' NetPaid sums each component separately with nulls as 0, which equals the sum of
                ' per-pension net amounts: pensions netting 9500 and 4000 in one branch give
                ' 13500. departmentMaster is joined but not selected, so only pensions whose
                ' control record has a matching department are counted.
                strSQL = " select ((sum(" + GetIsNullForSQL() + "(pm.Basic,0)) + sum(" + GetIsNullForSQL() + "(p.DA,0)) - sum(" + GetIsNullForSQL() + "(pm.CommutedAmount,0))) + sum(" + GetIsNullForSQL() + "(p.MedicalAllownce,0))) as NetPaid,  pm.BranchCode,b.Name " _
                                  & " from ppocontrol p,pensionMaster pm,departmentMaster d,BranchMaster b " _
                                  & " where p.code =pm.PPOControlCode and p.DeptCode = d.code   " _
                                  & " and pm.BranchCode = b.code group by pm.BranchCode,b.name "
                AddToLog("GetPensionPaymentSumm", strSQL)

                tblTemp = OpenDataTable(strSQL, "", True)

                If tblTemp.Rows.Count = 0 Then
                    blnData = False
                    GetPensionPaymentSumm = Nothing
                    GoTo Err
                End If

                objRepDef.m_Report.Database.Tables(0).SetDataSource(tblTemp)

                ' Same joins as the main query with department code and description added to the
                ' grouping, so each branch total above equals the sum of that branch's rows here.
                strSQL1 = "  select ((sum(" + GetIsNullForSQL() + "(pm.Basic,0)) + sum(" + GetIsNullForSQL() + "(p.DA,0)) - sum(" + GetIsNullForSQL() + "(pm.CommutedAmount,0))) + sum(" + GetIsNullForSQL() + "(p.MedicalAllownce,0))) as NetPaid, " _
                                  & "  pm.BranchCode,b.Name,d.Code,d.Descr  " _
                                  & " from ppocontrol p,pensionMaster pm,departmentMaster d,BranchMaster b  " _
                                  & " where p.code =pm.PPOControlCode and p.DeptCode = d.code   " _
                                  & " and pm.BranchCode = b.code group by pm.BranchCode,b.name,d.Code,d.descr "
                AddToLog("GetPensionPaymentSumm", strSQL1)

                tblPara = OpenDataTable(strSQL1, "", True)

                ' Unlike GetRBIBondOutStanding, subreport binding and header setup have no inner
                ' Try, so a failure here reaches the outer Catch and is rethrown.
                objRepDef.m_Report.Subreports("rptGetPensionPaymentSumm").Database.Tables(0).SetDataSource(tblPara)

                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Pension Payment Summary As Month " & pMonth & " as on date " & mworkingdate
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            End If
            blnData = True
            GetPensionPaymentSumm = objRepDef.m_Report
Err:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPensionPaymentSumm", g_modName, True)
        End Try
    End Function
#End Region

#Region "Get Commemorative Report"
    ''' <summary>
    ''' Lists commemorative stock balances per branch with the master item's GL accounts, values and
    ''' currency, for branches pFBrCode to pTBrCode inclusive, ordered by branch.
    ''' </summary>
    Public Function GetCommemorativeRep(ByRef blnData As Boolean, ByVal pFBrCode As Integer, ByVal pTBrCode As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strSQL As String
        Dim tblTemp As New DataTable
        Dim objRepDef As New clsCallReport
        Try
            If objRepDef.GetReport(9090, RptFileTypeEnum.File, True) = True Then

                ' Master items with status 9 are left out, and a null status counts as 0 and is
                ' kept. The inner join to BranchMaster drops stock rows whose branch code has no
                ' branch record.
                strSQL = " select cd.CommemoCode,cd.BranchCode,c.BalanceGlAcno,c.CreditGLAcno,c.IncomeGlAcno,c.Operator,c.FaceValue,c.SellValue, " _
                                    & " c.Currency,c.Description,cd.balance, B.Name " _
                                    & " from commemoStockdtl cd,CommemoRativeMst c,BranchMaster B " _
                                    & " where cd.CommemoCode = c.code and " + GetIsNullForSQL() + "(c.Status,0) <> 9 and B.code=cd.BranchCode  " _
                                    & " and cd.BranchCode between " & pFBrCode & " and " & pTBrCode & " order by cd.BranchCode  "
                AddToLog("GetCommemorativeRep", strSQL)

                tblTemp = OpenDataTable(strSQL, "", True)

                If tblTemp.Rows.Count = 0 Then
                    blnData = False
                    GetCommemorativeRep = Nothing
                    GoTo Err
                End If

                objRepDef.m_Report.Database.Tables(0).SetDataSource(tblTemp)

                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "CommemoRative Report From BranchCode " & pFBrCode & " To " & pTBrCode & " as on date " & mworkingdate
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objRepDef.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            End If
            blnData = True
            GetCommemorativeRep = objRepDef.m_Report
Err:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommemorativeRep", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns code and Descr of one branch's departments, ordered by code, in a DataTable named
    ''' BranchDepartments; errors are reported under the name GetList.
    ''' </summary>
    Public Function GetDepartment(ByVal Branchid As Integer) As DataTable
        Try
            Dim SqlStr As String = "select code,Descr from BranchDepartments where Branchcode=" & Branchid & " order by code"
            Return OpenDataTable(SqlStr, "BranchDepartments", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the branch's UserDeptWiseAutho value with null read as 0; errors are reported under
    ''' the name GetBranchType.
    ''' </summary>
    Public Function GetUserBranch(ByVal BranchID As Integer) As Integer
        Try

            Dim strsql As String
            Dim intType As Integer
            strsql = "select " + GetIsNullForSQL() + "(UserDeptWiseAutho,0) from branchmaster where code=" & BranchID & ""
            ' Option Strict Off lets the scalar result convert implicitly to Integer here.
            intType = ExecuteScalar(strsql, True)
            Return intType
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchType", g_modName, True)
        End Try
    End Function
End Class
