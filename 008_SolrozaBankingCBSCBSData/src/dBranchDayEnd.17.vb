' Gathers figures for the branch day-end and year-end steps by building SQL text, running it
' through the inherited helpers (OpenDataTable, ExecuteQuery, ExecuteScalar) and returning tables,
' counts, flags or a Crystal Reports document. Some queries are written twice, with Oracle nvl and
' with isnull, and DBType picks one; others get the null function from GetIsNullForSQL so a single
' text serves both databases. The profit-and-loss initialisation path copies GL balances into a
' scratch table for that call, adds the day's authorised transactions, sums the result by branch
' and currency, then drops the table. Validation methods add "|"-terminated messages to a ByRef
' string, and every method rethrows failures wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.ExceptionMgr
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Builds the group-wise balance report. blndata comes back True with the loaded
    ''' ReportDocument, or False with Nothing when the balance query finds no rows or the report
    ''' definition cannot be loaded.
    ''' </summary>
    Public Function GetManagerGrpBalData(ByRef blndata As Boolean, ByVal pTrnDate As Date, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pCurrencyCode As String = "USD") As ReportDocument
        ''to get balance of balcra accounts groupwise
        Dim cSqlStr As String
        Dim aReport As clsCallReport
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim cSqlStr2 As String
        Dim RptHead As String = ""

        aReport = New clsCallReport

        Try
            ' The union gives up to two rows per customer group and currency: summed clear
            ' balances of accounts with BaseType 2 to 5 (flag empty) and summed deposit amounts of
            ' BaseType 6 accounts (flag 'Deposit'). A null Status counts as 0, so only status 9
            ' rows are excluded. The ORDER BY sorts the whole union.
            cSqlStr = " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                      " sum(AM.ClearBalance) as Balance, '' flag " & _
                      "  from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM " & _
                      " Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber  and AM.AcNo = A.AcNo And " & _
                      GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And " & _
                      GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0  and A.BaseType in (2,3,4,5) " & _
                      " group by c.groupno, CM.Description , A.CurrencyCode " & _
                      " Union All " & _
                      " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                      " sum(DM.DepositAmount) as Balance, 'Deposit' flag " & _
                      " from Customer C, CustomerGroupMaster CM, Accounts A, Depositmaster DM " & _
                      " Where c.GroupNo = CM.Code And c.Code = a.CustomerNumber  and DM.AcNo = A.AcNo And " & _
                      GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And " & _
                      GetIsNullForSQL() & "(DM.Status,0)<>9  and A.BaseType in (6) " & _
                      " group by c.groupno, CM.Description , A.CurrencyCode " & _
                      " order by groupno, currencycode "

            dt = OpenDataTable(cSqlStr, "", True)

            ' An empty balance set ends the method before the transaction query runs and before
            ' any report is loaded.
            If dt.Rows.Count <= 0 Then
                blndata = False
                GetManagerGrpBalData = Nothing
                Exit Function
            End If

            ' Second data set: per group and currency, the summed CurrencyAmount of the day's
            ' transactions with CrDr 1 to 3, Status 0 and Authorised 1 on pTrnDate. The date is
            ' formatted with SQLDATEFORMAT and usCulture, so the literal does not depend on the
            ' machine's culture settings.
            cSqlStr2 = " select C.GroupNo, CM.Description ,A.CurrencyCode, " & _
                       " sum(d.CurrencyAmount) as Balance " & _
                       " from Customer C, CustomerGroupMaster CM, Accounts A, AccountMaster AM, DailyTransactions D " & _
                       " Where c.GroupNo = CM.Code and d.crdr in (1,2,3 ) And c.Code = a.CustomerNumber  and AM.AcNo = A.AcNo And d.Status = 0 and d.Authorised = 1 and " & _
                       GetIsNullForSQL() & "(A.Status,0)<>9 And " & _
                       GetIsNullForSQL() & "(A.Authorised,0)=0  and D.AcNo = A.AcNo and D.TrnDate = '" & _
                       pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                       "  group by c.groupno, CM.Description , A.CurrencyCode "

            dt2 = OpenDataTable(cSqlStr2, "", True)

            ' If GetReport cannot load the definition for this report id, the Else branch returns
            ' Nothing with blndata False.
            If aReport.GetReport(ReportId.iCBS_MngDayEnd4GrandTotal, EnumClass.RptFileTypeEnum.RPT_FILE, True) Then
                With aReport.m_Report.ReportDefinition
                    ' dt feeds both the main report and the MngDayEnd5GrBalance subreport. dt2
                    ' feeds only the MngDayEnd6CrRecvGrp subreport. The subreport names must match
                    ' those inside the .rpt file, or OpenSubreport throws and the Catch rethrows.
                    aReport.m_Report.Database.Tables(0).SetDataSource(dt)

                    ' Text objects are looked up by name in the first section of each area. The
                    ' bank title is blanked, the report title takes RptHead (still empty here),
                    ' and workingdate appears in both the header and the footer.
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankTitle"), TextObject).Text = ""
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRptTitle"), TextObject).Text = RptHead
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtWorkingDate"), TextObject).Text = workingdate
                    ' Because + binds tighter than &, this gives userid followed by "/" and the
                    ' terminal number, for example "ABC/3".
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserID"), TextObject).Text = userid + "/" & terminalid
                    CType(.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date : " & workingdate
                End With
                aReport.m_Report.OpenSubreport("MngDayEnd5GrBalance.rpt").Database.Tables(0).SetDataSource(dt)
                aReport.m_Report.OpenSubreport("MngDayEnd6CrRecvGrp.rpt").Database.Tables(0).SetDataSource(dt2)
            Else
                blndata = False
                GetManagerGrpBalData = Nothing
                Exit Function
            End If

            ' Reached only after the data sources and header texts are set.
            blndata = True
            GetManagerGrpBalData = aReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetManagerGrpBalData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns, per branch and currency, the summed negative and positive closing balances of
    ''' profit-and-loss accounts after the day's transactions, together with the currency's PL
    ''' initialise GL account. The steps must run in order: copy, reset closing to opening, apply
    ''' transactions, summarise, drop.
    ''' </summary>
    Public Function GetDataTableForPLInitBrWise(ByVal pWorkingDate As Date) As DataTable
        Dim rsTemp As DataTable
        Dim i As Integer
        Const PLBalanceTableName As String = "PLINIT"
        Dim cSqlstr As String
        Dim tmpbranchglpl As String
        Try
            Randomize()
            ' The suffix is the first 20 hex digits of a new GUID, so each call works on its own
            ' table, for example "PLINIT" followed by 20 hex digits.
            tmpbranchglpl = "PLINIT" & System.Guid.NewGuid().ToString("N").Substring(0, 20)
            ' Removes any leftover table with the same name, so the create or select-into below
            ' does not fail on an existing object.
            DropTableExist(tmpbranchglpl, True)

            ' Oracle copies with CREATE TABLE AS SELECT and SQL Server with SELECT INTO. Either
            ' way the new table takes the columns of branchglpl and only the rows for accounts
            ' with basetype 1 and actype 2.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                cSqlstr = "create table " & tmpbranchglpl & " as select bg.* from branchglpl bg,accounts a where bg.acno=a.acno and a.basetype=1 and a.actype=2"
            Else
                cSqlstr = "select bg.* into " & tmpbranchglpl & " from branchglpl bg,accounts a where bg.acno=a.acno and a.basetype=1 and a.actype=2"
            End If

            i = ExecuteQuery(cSqlstr, False, 180)

            ' Setting closing equal to opening first lets the next update compute closing as
            ' opening plus one sum minus the other, instead of adding onto an old closing figure.
            cSqlstr = "update " & tmpbranchglpl & " set closingbalance = openingbalance"
            i = ExecuteQuery(cSqlstr, False, 180)

            ' CrDr 1 to 3 amounts are added and CrDr 4 to 6 amounts are subtracted. For example,
            ' opening 1000, a CrDr 1-3 sum of 300 and a CrDr 4-6 sum of 500 give closing 800.
            ' Transactions count only with Status 0, Type 1 to 25, non-zero Amount,
            ' fritransindicator null or below 2, and Authorised 1. Only rows whose branch has such
            ' a transaction, and whose acno has one at that branch with account type code below 3,
            ' are updated; all other rows keep the opening balance.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                cSqlstr = " update " & tmpbranchglpl & "  bg " & _
                          " set closingbalance = closingbalance " & _
                          " + nvl((select nvl(sum(d.Amount), 0) from dailytransactions d" & _
                          " where bg.branchcode = d.branchcode and bg.acno = d.acno" & _
                          " and d.Status = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0" & _
                          " and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1" & _
                          " and d.crdr > 0 and d.crdr < 4), 0) " & _
                          " - nvl((select nvl(sum(d.Amount), 0) from dailytransactions d" & _
                          " where bg.branchcode = d.branchcode and bg.acno = d.acno" & _
                          " and d.Status = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0" & _
                          " and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1" & _
                          " and d.crdr > 3 and d.crdr < 7), 0) " & _
                          " where bg.branchcode in (select distinct dt.branchcode" & _
                          " From DailyTransactions dt" & _
                          " Where dt.Status = 0 And dt.Type > 0 And dt.Type < 26" & _
                          " And dt.CrDr > 0 and dt.CrDr < 7 And dt.Amount <> 0" & _
                          " And nvl(dt.fritransindicator, 0) < 2 And dt.Authorised = 1) " & _
                          " and bg.acno in (select distinct acno" & _
                          " From DailyTransactions dt left outer join accounttype t on dt.AcType = t.code" & _
                          " Where t.Code < 3 And dt.Status = 0 And dt.Type > 0 And dt.Type < 26" & _
                          " And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0" & _
                          " And nvl(dt.fritransindicator, 0) < 2 And dt.Authorised = 1 and dt.branchcode = bg.branchcode) "
            Else
                ' The SQL Server form needs UPDATE ... FROM with the alias bg, because the
                ' correlated subqueries refer to bg. The Oracle form puts the alias directly on
                ' the UPDATE.
                cSqlstr = " update " & tmpbranchglpl & " set closingbalance = closingbalance " & _
                          " + isnull((select isnull(sum(d.Amount), 0) from dailytransactions d" & _
                          " where bg.branchcode = d.branchcode and bg.acno = d.acno" & _
                          " and d.Status = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0" & _
                          " and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1" & _
                          " and d.crdr > 0 and d.crdr < 4), 0) " & _
                          " - isnull((select isnull(sum(d.Amount), 0) from dailytransactions d" & _
                          " where bg.branchcode = d.branchcode and bg.acno = d.acno" & _
                          " and d.Status = 0 And d.Type > 0 And d.Type < 26 And d.Amount <> 0" & _
                          " and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1" & _
                          " and d.crdr > 3 and d.crdr < 7), 0) " & _
                          " From " & tmpbranchglpl & " bg " & _
                          " where bg.branchcode in (select distinct dt.branchcode" & _
                          " From DailyTransactions dt" & _
                          " Where dt.Status = 0 And dt.Type > 0 And dt.Type < 26" & _
                          " And dt.CrDr > 0 and dt.CrDr < 7 And dt.Amount <> 0" & _
                          " And IsNull(dt.fritransindicator, 0) < 2 And dt.Authorised = 1) " & _
                          " and bg.acno in (select distinct acno" & _
                          " From DailyTransactions dt left outer join accounttype t on dt.AcType = t.code" & _
                          " Where t.Code < 3 And dt.Status = 0 And dt.Type > 0 And dt.Type < 26" & _
                          " And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0" & _
                          " And IsNull(dt.fritransindicator, 0) < 2 And dt.Authorised = 1 and dt.branchcode = bg.branchcode) "
            End If

            ExecuteQuery(cSqlstr, True, 180)

            ' The inner select puts each non-zero closing balance of an AcType 2 account into
            ' NegBal or PosBal and leaves the other null. The outer select sums both with null as
            ' 0. For example, balances -200, 500 and -50 for one branch and currency give NgBal
            ' -250, PsBal 500 and DiffBal 250. Currencies whose InitPLGLAcno matches no account
            ' drop out. Rows sort by branch, then by currency descending. The Oracle form compares
            ' currency codes through UPPER.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                cSqlstr = "select AC.BrCode,AC.BrName,AC.Currency," & _
                          " Sum(nvl(AC.NegBal,0)) as NgBal,Sum(nvl(AC.PosBal,0)) as PsBal," & _
                          " Sum(nvl(AC.NegBal,0)) + Sum(nvl(AC.PosBal,0)) as DiffBal," & _
                          " C1.InitPLGLAcno As PLInitGLAcno, A.Name as PLInitGLAcName" & _
                          " From " & _
                          " (  Select B.Code as BrCode,B.Name as BrName,A.Acno," & _
                          " Case When nvl(BG.ClosingBalance,0)<0 then nvl(BG.ClosingBalance,0) End NegBal, " & _
                          " Case When nvl(BG.ClosingBalance,0)>0 then nvl(BG.ClosingBalance,0) End PosBal, " & _
                          " C.Code As Currency From " & tmpbranchglpl & " BG,Accounts A,Currency C,BranchMaster B " & _
                          " Where BG.Acno = a.Acno And UPPER(a.CurrencyCode) = UPPER(C.Code) And B.Code = BG.BranchCode " & _
                          " And A.AcType=2 And BG.ClosingBalance<>0   )AC,Accounts A,Currency C1 " & _
                          " Where UPPER(AC.Currency)=UPPER(C1.Code) And A.Acno=C1.InitPLGLAcno" & _
                          " Group By AC.BrCode,AC.BrName,AC.Currency,C1.InitPLGLAcno,A.Name Order By AC.BrCode,AC.Currency Desc"
            Else
                cSqlstr = "select AC.BrCode,AC.BrName,AC.Currency," & _
                          " Sum(isnull(AC.NegBal,0)) as NgBal,Sum(isnull(AC.PosBal,0)) as PsBal," & _
                          " Sum(isnull(AC.NegBal,0)) + Sum(isnull(AC.PosBal,0)) as DiffBal," & _
                          " C1.InitPLGLAcno As PLInitGLAcno, A.Name as PLInitGLAcName" & _
                          " From " & _
                          " (  Select B.Code as BrCode,B.Name as BrName,A.Acno," & _
                          " NegBal=Case When IsNull(BG.ClosingBalance,0)<0 then " & _
                          " IsNull(BG.ClosingBalance,0) End, " & _
                          " PosBal=Case When IsNull(BG.ClosingBalance,0)>0 then " & _
                          " IsNull(BG.ClosingBalance,0) End, " & _
                          " C.Code As Currency From " & tmpbranchglpl & " BG,Accounts A,Currency C,BranchMaster B " & _
                          " Where BG.Acno = a.Acno And a.CurrencyCode = C.Code And B.Code = BG.BranchCode " & _
                          " And A.AcType=2 And BG.ClosingBalance<>0   )AC,Accounts A,Currency C1 " & _
                          " Where AC.Currency=C1.Code And A.Acno=C1.InitPLGLAcno" & _
                          " Group By AC.BrCode,AC.BrName,AC.Currency,C1.InitPLGLAcno,A.Name Order By AC.BrCode,AC.Currency Desc"
            End If

            ' The scratch table is dropped only after its summary has been read into the in-memory
            ' table named PLINIT.
            rsTemp = OpenDataTable(cSqlstr, PLBalanceTableName, True)
            DropTableExist(tmpbranchglpl, True)
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableForPLInitBrWise", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists AcType 2 accounts at branch pBrCode with a non-zero closing balance stored in balances
    ''' for pDate, with each account's currency PL initialise GL account. Rows are ordered by
    ''' currency, then by account number. The figures come from stored balances, not from
    ''' recomputing transactions.
    ''' </summary>
    Public Function GetDataTableForBackDatedPLInit(ByVal pDate As Date, ByVal pBrCode As Integer) As DataTable
        Dim cSqlstr As String
        Dim rsTemp As DataTable
        Try
            cSqlstr = "select a.acno, a.name, a.currencycode,b.ClosingBalance,c.InitPLGLAcNo " & _
                      " from accounts a, balances b, currency c " & _
                      " where a.acno = b.acno and UPPER(a.currencycode)=UPPER(c.code) " & _
                      " and a.actype=2 and " & GetIsNullForSQL() & "(b.ClosingBalance,0) <> 0 and b.trndate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                      " and a.status <> 9 and b.branchcode = " & pBrCode & " Order by a.currencycode, a.acno"
            rsTemp = OpenDataTable(cSqlstr, "", True)
            Return rsTemp
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetDataTableForBackDatedPLInit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Checks the PL initialise account of every currency and keeps going after a failure, so one
    ''' currency can add up to three messages. Text already in pOutErrMsg is kept and also makes the
    ''' result False.
    ''' </summary>
    Public Function IsValidForYearEnd(ByVal pWorkingDate As Date, ByRef pOutErrMsg As String) As Boolean
        Dim dum As Double, r As DataTable, TopRow As DataRow
        Dim cCur As dCurrency = New dCurrency()
        Dim FoundErr As Boolean
        Dim TmpStr As String
        Dim PLInit As Short
        Try
            r = cCur.GetList(False, False)
            ' With no currency list there is nothing to check, so this message replaces the
            ' caller's text and the method returns at once.
            If r Is Nothing OrElse r.Rows.Count = 0 Then
                pOutErrMsg = "Currency List Not Found|"
                Return False
            End If
            For Each TopRow In r.Rows
                ' A null or zero InitPLGLAcno means the account is not set, for example giving "PL
                ' Initialise A/c Not Set For Currency : USD|". Continue For then skips the other
                ' three checks for that currency.
                dum = IIf(IsDBNull(TopRow("InitPLGLAcno")), 0, TopRow("InitPLGLAcno"))
                If dum = 0 Then
                    pOutErrMsg = pOutErrMsg & ("PL Initialise A/c Not Set For Currency : " & TopRow("Code")) & "|"
                    Continue For
                Else
                    ' The account must not be the GLAccountNumber of any account type.
                    PLInit = ExecuteScalar("select count(*) from accounttype where glaccountnumber=" & dum, True)
                    If PLInit > 0 Then
                        pOutErrMsg = pOutErrMsg + "PL Init A/c# " & dum & " Of Currency : " & TopRow("Code") & " Cannot Be GLAccountNumber " & "|"
                    End If

                    PLInit = 0
                    ' The account must exist with basetype 1 and actype 1; a count of zero adds
                    ' the GL-type message.
                    TmpStr = "select count(*) from accounts where acno=" & dum & " and basetype=1 and actype=1"
                    PLInit = ExecuteScalar(TmpStr, True)
                    If PLInit <= 0 Then
                        pOutErrMsg = pOutErrMsg + "PL Init A/c# " & dum & " Of Currency : " & TopRow("Code") & " Must Be Of GL Type Only " & "|"
                    End If

                    PLInit = 0
                    ' The account's currency must match the currency row, compared in upper case.
                    ' Quotes in the code are doubled so a code with an apostrophe stays one SQL
                    ' literal.
                    TmpStr = "select count(*) from accounts where acno=" & dum & " and UPPER(CurrencyCode)='" & TopRow("Code").ToString.ToUpper.Replace("'", "''") & "'"
                    PLInit = ExecuteScalar(TmpStr, True)
                    If PLInit <= 0 Then
                        pOutErrMsg = pOutErrMsg + "PL Init A/c# " & dum & " Of Currency : " & TopRow("Code") & " Must Be Of Currency " & TopRow("Code") & "|"
                    End If
                End If
            Next

            ' Returns True only when no message was collected, whether from the caller or from the
            ' loop.
            If pOutErrMsg <> "" Then
                Return False
            Else
                Return True
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsValidForYearEnd", gModuleName, True)
        Finally
            cCur = Nothing
            r = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Treats year end as done when a table named PLBalances followed by the year of pWorkingDate
    ''' exists. pErrMsg is set, not appended to, and only in that case.
    ''' </summary>
    Public Function IsYearEndCompleted(ByVal pWorkingDate As Date, ByRef pErrMsg As String) As Boolean
        Dim pBalanceTableName As String
        Try
            pBalanceTableName = "PLBalances" & Year(pWorkingDate)
            If CheckTableExists(pBalanceTableName) Then
                pErrMsg = "Year End Process Already Completed.|"
                Return True
            Else
                Return False
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsValidForYearEnd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts remittance records at the branch with TrnType 2 and indicator other than 9 whose
    ''' cancellation is not authorised (null or 0). pInd 1 selects DD and any other value selects
    ''' BC. A DBNull result is returned as 0.
    ''' </summary>
    Private Function GetUnAuthorisedDDPOCancellation(ByVal pBranchId As Integer, ByVal pInd As Short) As Integer
        Dim cSqlStr As String, CRes As Object
        Dim DDPO As String
        Try
            If pInd = 1 Then
                DDPO = "DD"
            Else
                DDPO = "BC"
            End If
            cSqlStr = "Select count(*) from remittransaction where (iscancelauthorised is null or iscancelauthorised = 0) "
            cSqlStr = cSqlStr & " and UPPER(DDBC) = '" & DDPO & "' and TrnType = 2 and indicator <> 9 " & _
                    " and branchcode = " & pBranchId
            CRes = ExecuteScalar(cSqlStr, True)
            If IsDBNull(CRes) Then
                GetUnAuthorisedDDPOCancellation = 0
            Else
                GetUnAuthorisedDDPOCancellation = CRes
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetUnAuthorisedDDPOCancellation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Resets yearly counters and totals in six separate statements and returns True, or rethrows
    ''' on failure. Each statement runs on its own, so statements before a failing one have already
    ''' taken effect.
    ''' </summary>
    Public Function InitialiseFiscalRunningNo() As Boolean
        ''to initialise the fiscal number

        Dim cSqlStr As String
        Try
            ' The non-zero filter touches only rows that need changing; rows holding null are left
            ' null.
            cSqlStr = "Update DepositMaster set FiscalAmount=0 Where " & GetIsNullForSQL() & "(FiscalAmount,0) <> 0"
            ExecuteQuery(cSqlStr, True, 180)

            ' Only running numbers whose InitialiseWhen is 'Y', in any case, are set back to zero.
            cSqlStr = "Update RunningNumbers set value = 0 where UPPER(InitialiseWhen) = 'Y'"
            ExecuteQuery(cSqlStr, True, 180)

            cSqlStr = "Update DepositMaster set Yearlytax=0 Where " & GetIsNullForSQL() & "(Yearlytax,0) <> 0"
            ExecuteQuery(cSqlStr, True, 180)
            ' This and the turnover reset below have no filter and update every row.
            cSqlStr = "update billscontrolbranch  set  lastrunningno=0"
            ExecuteQuery(cSqlStr, True, 180)

            cSqlStr = "update accountmaster set drturnover=0,crturnover=0,drcashturnover=0,crcashturnover=0 "
            ExecuteQuery(cSqlStr, True, 180)

            cSqlStr = "update LockerAccount set AdditionalOpr=0 where " & GetIsNullForSQL() & "(AdditionalOpr,0) <> 0"
            ExecuteQuery(cSqlStr, True, 180)
            Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InitialiseFiscalRunningNo", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the latest YearEndDate. An empty table makes MAX return one null row, so the result
    ''' stays Nothing, which is Date.MinValue.
    ''' </summary>
    Public Function GetLastYearEndDate() As Date
        Dim cSqlStr As String = String.Empty
        Dim rsYearEndDates As DataTable
        Dim dtYearEndDate As Date = Nothing
        Try
            cSqlStr = "SELECT Max(YearEndDate) from YearEndDates "
            rsYearEndDates = OpenDataTable(cSqlStr, "", True)
            If Not rsYearEndDates Is Nothing Then
                If rsYearEndDates.Rows.Count > 0 Then
                    If Not IsDBNull(rsYearEndDates.Rows(0).Item(0)) Then
                        dtYearEndDate = rsYearEndDates.Rows(0).Item(0)
                    End If
                End If
            End If
            GetLastYearEndDate = dtYearEndDate
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetLastYearEndDate", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the day-end stored procedure for the branch on either database and returns its table.
    ''' CanGoAhead is True when at least one row comes back, and False when the result is Nothing or
    ''' empty.
    ''' </summary>
    Public Function GetAllUnAuthorisedList(ByVal BranchID As Integer, ByRef CanGoAhead As Boolean) As DataTable
        Dim dr As DataTable = Nothing
        Dim CommandObj As OracleClient.OracleCommand = New OracleClient.OracleCommand
        Try
            ' Oracle returns the result set through the output ref-cursor parameter io_cv1, bound
            ' with the branch number.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                CommandObj.Parameters.Add("mmbranchcode", System.Data.OracleClient.OracleType.Number).Value = BranchID
                Dim RefCurParam1 As System.Data.OracleClient.OracleParameter = CommandObj.Parameters.Add("io_cv1", System.Data.OracleClient.OracleType.Cursor)
                RefCurParam1.Direction = ParameterDirection.Output
                dr = OpenDataTableWithSP_Oracle("lanvovex_getunautholistfordayend", CommandObj, 0)
            Else

                ' The array has two elements: the branch code as input and a return-value slot.
                Dim params As System.Data.SqlClient.SqlParameter() = New System.Data.SqlClient.SqlParameter(1) {}

                params(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, BranchID, System.Data.ParameterDirection.Input)
                params(1) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, System.Data.ParameterDirection.ReturnValue)

                dr = OpenDataTableWithStoredProc("lanvovex_GetUnAuthorisedListForDayEnd", params, False, 180, True)
            End If
            If IsNothing(dr) OrElse dr.Rows.Count = 0 Then
                CanGoAhead = False
                Return dr
            Else
                CanGoAhead = True
                Return dr
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAllUnAuthorisedList", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Counts accounts at the branch opened on pWorkingDate that still have a zero clear balance,
    ''' status other than 9 and Authorised 0. A DBNull result is returned as 0.
    ''' </summary>
    Private Function GetAccountOpenWithzerobalance(ByVal pBranchId As Integer, ByVal pWorkingDate As Date) As Integer
        Dim cSqlStr As String, Cres As Object
        Try
            cSqlStr = "select count(*) from accounts a,accountmaster b where a.acno=b.acno and status <> 9 and openingdate = '" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " and clearbalance = 0 and a.authorised = 0 and a.branchcode = " & pBranchId
            Cres = ExecuteScalar(cSqlStr, True)
            If IsDBNull(Cres) Then
                GetAccountOpenWithzerobalance = 0
            Else
                GetAccountOpenWithzerobalance = Cres
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAccountOpenWithzerobalance", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the day's transactions at the branch whose TransactionCode differs from branchCode.
    ''' It leaves out VoucherTakenFrom 1038, the HO account numbers in BranchHOAccounts and
    ''' transactions already listed in InterBranchApproved. The date goes through
    ''' GetDateStringForSQL.
    ''' </summary>
    Private Function GetInterBranchNotApprovedData(ByVal pBranchId As Integer, ByVal pWorkingDate As Date) As Integer
        Dim cSqlStr As String, CRes As Object
        Try
            cSqlStr = "select count(Auto) from  Dailytransactions where VoucherTakenFrom <> 1038 " & _
                      " and acno  not  in ( select  HOAccountNumber from BranchHOAccounts where HOAccountNumber is not null) " & _
                      "  and acno  not  in ( select BrHOAcno from BranchHOAccounts where BrHOAcno is not null) " & _
                      " and TransactionCode <> branchCode and  Auto not in (select DailyAuto From InterBranchApproved) " & _
                      " and branchcode = " & pBranchId & " and trnDate ='" & GetDateStringForSQL(pWorkingDate, False) & "'"
            CRes = ExecuteScalar(cSqlStr, True)
            If IsDBNull(CRes) Then
                GetInterBranchNotApprovedData = 0
            Else
                GetInterBranchNotApprovedData = CRes
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetInterBranchNotApprovedData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter as GetAccountOpenWithzerobalance but returns the rows, adding the
    ''' operator's AlphaCode. The inner join to users lists only accounts whose operator matches a
    ''' user row.
    ''' </summary>
    Public Function GetAccountListOpenWithzerobalance(ByVal pBranchId As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim CSQL As String, D As DataTable
        Try
            CSQL = "select A.Acno,A.Name,a.OpeningDate as OpenDate,b.ClearBalance as Balance ,u.AlphaCode from accounts a,accountmaster b,users u  where(a.acno = b.acno" & _
                   " And status <> 9 And a.operator = u.code)  and openingdate = '" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & " and clearbalance = 0 and a.authorised = 0 and a.branchcode = " & pBranchId
            D = OpenDataTable(CSQL, "", True)
            Return D
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAccountListOpenWithzerobalance", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' pFreq is placed as written inside both IN lists, so it must be a comma-separated list such
    ''' as "1,2". An account counts for its type and currency when the credit frequency matches and
    ''' CrInterestApplDate is before pDate, or when the debit frequency matches and
    ''' DrInterestApplDate is before pDate. It is counted once even if both sides match. Only
    ''' accounts with status other than 9 and Authorised 0 are counted.
    ''' </summary>
    Public Function GetAcTypeListForPendingIntCalcAlert(ByVal pFreq As String, ByVal pDate As Date) As DataTable

        Dim cSqlstr As String
        Try
            cSqlstr = "select at.Code as AcType,at.CurrencyCode,i.CrFreq,i.DrFreq,Count(a.AcType) as NoOfAccounts " & _
                      "from InterestCalcFreqPara i, AccountType at, " & _
                      " AccountMaster am, Accounts a  " & _
                      " where at.code = i.AcType And at.currencycode = i.currencycode" & _
                      " And at.code = a.AcType And at.currencycode = a.currencycode " & _
                      " and am.acno=a.acno and a.status<>9 and a.Authorised=0 " & _
                      " and ((i.CrFreq in (" & pFreq & ") and am.CrInterestApplDate < '" & GetDateStringForSQL(pDate, False) & "')" & _
                      " or (i.DrFreq in (" & pFreq & ") and am.DrInterestApplDate < '" & GetDateStringForSQL(pDate, False) & "'))  " & _
                      " group by at.Code,at.CurrencyCode,i.CrFreq,i.DrFreq"
            Return OpenDataTable(cSqlstr, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcTypeListForPendingIntCalcAlert", gModuleName, True)
        End Try

    End Function


End Class
