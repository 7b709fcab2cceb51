' Builds three Crystal Reports documents: a per-transaction risk category report, a report of
' account risk category changes, and a clearing operations report grouped by bank and date. Each
' method follows the same path. It loads a template by id through clsCallReport.GetReport, builds
' SQL by string concatenation, runs the query into a DataTable, binds that table to the template's
' first table, fills header text objects and returns vcRep.m_Report. The ByRef data flag is set
' False with Nothing returned when the query yields no rows, and True when a report is returned.
' Exceptions from the query or binding are passed through LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Methods"

    ''' <summary>
    ''' Reports authorised transactions in an account, date, currency, branch and base type range,
    ''' together with the risk categories recorded when each transaction was posted. Old and New
    ''' category values come from riskcategoryhistory when a matching row exists. Otherwise both
    ''' fall back to the same unqualified column (riskcategorytran for debit, riskcategoryCr for
    ''' credit), so a transaction without history shows identical old and new values.
    ''' </summary>
    Public Function GetRiskCategoryChangeRep(ByRef blndata As Boolean, ByVal pCurrency As String, ByVal pBaseType As Integer, ByVal stAcNo As Long, ByVal EnAcNo As Long, ByVal mfromDate As Date, ByVal mtoDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSql As New StringBuilder
        Dim tDataTable As New DataTable
        Dim vcRep As New clsCallReport
        Dim strIsNull As String
        Dim strTableName As String = ""

        ' GetIsNullForSQL supplies the null-replacement function name for the database in use. It
        ' is spliced into every coalesced column below.
        strIsNull = GetIsNullForSQL()
        Try

            ' Only DailyTransactions is read when the whole range is the working day. For example,
            ' with working date, from date and to date all the same day, DailyTransactions is
            ' used. Any other range reads MonthlyTrnView.
            If mWorkingDate = mfromDate AndAlso mWorkingDate = mtoDate Then
                strTableName = "DailyTransactions"
            Else
                strTableName = "MonthlyTrnView"
            End If
            ' Template 13450 is loaded into vcRep.m_Report. If loading fails, the function exits
            ' at the Else branch, returning Nothing and leaving blndata unchanged.
            If vcRep.GetReport(13450, RptFileTypeEnum.CR, True) Then

                ' DRLimit and CRLimit are emitted as constant zeros so the template's fields still
                ' bind.
                strSql.Append("select h.auto as autono,h.acno," & strIsNull & "(rch.OldDrRiskCategory,isnull(riskcategorytran,0)) OldDrRiskCategory, " & strIsNull & "(rch.NewDrRiskCategory,isnull(riskcategorytran,0)) NewDrRiskCategory ,")
                strSql.Append(" rch.DrTurnover,  " & strIsNull & "(rch.OldCrRiskCategory,isnull(riskcategoryCr,0)) OldCrRiskCategory," & strIsNull & "(rch.NewCrRiskCategory,isnull(riskcategoryCr,0)) NewCrRiskCategory,rch.CrTurnOver,  ")
                strSql.Append(" rch.ChangeBy,rch.EntryOpr,rch.Entrynode,rch.entrydate,rch.Entrytime,rch.LastAutoNo," & strIsNull & "(rch.OldRiskcategoryTran,0) OldRiskcategoryTran," & strIsNull & "(rch.NewRiskcategorytran,0) NewRiskcategorytran, a.basetype,a.name, a.actype, at.alphacode, at.CurrencyCode,u.alphacode as OprAlpha,c.designation,am.ClearBalance,0 DRLimit,0 CRLimit,C.Code As CustomerNumber, H.amount As TransactionAmount, a.BranchCode, BM.Name As BranchName    ")


                strSql.Append(" from " & strTableName & " H inner join Accounts a on h.AcNo = a.Acno  ")
                strSql.Append(" inner join AccountType at on a.CurrencyCode=at.CurrencyCode and a.actype=at.code  ")
                strSql.Append(" inner join accountmaster am on a.acno = am.acno  ")
                strSql.Append(" inner join BranchMaster BM  on A.BranchCode = BM.Code   ")
                strSql.Append(" inner join customer c on a.customernumber = c.code  ")
                strSql.Append(" Left Outer Join Users U on H.operator=U.Code ")
                ' The history join matches on both account and dailyauto = H.Auto, so each
                ' transaction picks up only the history row written for that posting.
                ' RiskCategoryParameters is comma-joined and constrained only by currency in the
                ' where clause. Accounts whose currency has no parameters row drop out, and
                ' several parameter rows for one currency would repeat each transaction.
                strSql.Append(" left outer join riskcategoryhistory rch on H.acno = rch.acno and rch.dailyauto = H.Auto,RiskCategoryParameters RC ")
                strSql.Append(" where a.CurrencyCode = RC.CurrencyCode   ")
                ' Both account bounds are inclusive and are concatenated as numbers.
                strSql.Append(" and a.acno between " & stAcNo & " and " & EnAcNo)
                strSql.Append(" and h.trnDate between '" & GetDateStringForSQL(mfromDate) & "' and '" & GetDateStringForSQL(mtoDate) & "'")
                strSql.Append(" and H.crdr < 4 and H.status = 0 and H.authorised=1 ")


                ' A blank currency or "ALL" applies no currency filter. Otherwise the comparison
                ' is upper-cased on both sides, and apostrophes are doubled before the value is
                ' embedded in the literal.
                If pCurrency.Trim <> "" AndAlso pCurrency.Trim.ToUpper <> "ALL" Then
                    strSql.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
                End If
                ' Branch codes 0 and 9999 both mean every branch, so no branch condition is added.
                If mBranchCode <> 0 And mBranchCode <> 9999 Then
                    strSql.Append(" and a.BranchCode=" & mBranchCode & " ")
                End If
                ' The stored basetype is one less than the parameter; a caller passing 3 selects
                ' accounts with basetype 2.
                strSql.Append(" and a.basetype=" & pBaseType - 1)


                ''to get todays transactions from daily transactions if To Date = Working Date and From Date<>To Date
                If mWorkingDate <> mfromDate AndAlso mWorkingDate = mtoDate Then
                    ' Union requires the column list below to match the first select in count and
                    ' order; change both together.
                    strSql.Append(" union all ")
                    strSql.Append("select h.auto as autono,h.acno," & strIsNull & "(rch.OldDrRiskCategory,isnull(riskcategorytran,0)) OldDrRiskCategory, " & strIsNull & "(rch.NewDrRiskCategory,isnull(riskcategorytran,0)) NewDrRiskCategory ,")
                    strSql.Append(" rch.DrTurnover,  " & strIsNull & "(rch.OldCrRiskCategory,isnull(riskcategoryCr,0)) OldCrRiskCategory," & strIsNull & "(rch.NewCrRiskCategory,isnull(riskcategoryCr,0)) NewCrRiskCategory,rch.CrTurnOver,  ")
                    strSql.Append(" rch.ChangeBy,rch.EntryOpr,rch.Entrynode,rch.entrydate,rch.Entrytime,rch.LastAutoNo," & strIsNull & "(rch.OldRiskcategoryTran,0) OldRiskcategoryTran," & strIsNull & "(rch.NewRiskcategorytran,0) NewRiskcategorytran, a.basetype,a.name, a.actype, at.alphacode, at.CurrencyCode,u.alphacode as OprAlpha,c.designation,am.ClearBalance,0 DRLimit,0 CRLimit,C.Code As CustomerNumber, H.amount As TransactionAmount, a.BranchCode, BM.Name As BranchName    ")


                    strSql.Append(" from Dailytransactions H inner join Accounts a on h.AcNo = a.Acno  ")
                    strSql.Append(" inner join AccountType at on a.CurrencyCode=at.CurrencyCode and a.actype=at.code  ")
                    strSql.Append(" inner join accountmaster am on a.acno = am.acno  ")
                    strSql.Append(" inner join BranchMaster BM  on A.BranchCode = BM.Code   ")
                    strSql.Append(" inner join customer c on a.customernumber = c.code  ")
                    strSql.Append(" Left Outer Join Users U on H.operator=U.Code ")
                    strSql.Append(" left outer join riskcategoryhistory rch on H.acno = rch.acno and rch.dailyauto = H.Auto,RiskCategoryParameters RC ")
                    strSql.Append(" where a.CurrencyCode = RC.CurrencyCode   ")
                    strSql.Append(" and a.acno between " & stAcNo & " and " & EnAcNo)
                    strSql.Append(" and h.trnDate between '" & GetDateStringForSQL(mfromDate) & "' and '" & GetDateStringForSQL(mtoDate) & "'")
                    strSql.Append(" and H.crdr < 4 and H.status = 0 and H.authorised=1 ")
                    If pCurrency.Trim <> "" AndAlso pCurrency.Trim.ToUpper <> "ALL" Then
                        strSql.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
                    End If
                    If mBranchCode <> 0 And mBranchCode <> 9999 Then
                        strSql.Append(" and a.BranchCode=" & mBranchCode & " ")
                    End If
                    strSql.Append(" and a.basetype=" & pBaseType - 1)

                End If

                ' The order by applies to the whole union. It therefore sorts on the output alias
                ' autono rather than h.auto.
                strSql.Append(" order by h.acno,autono ")

            Else
                Exit Function
            End If


            ' Runs the query. A database error here jumps to the outer Catch before the log call
            ' below, so failing SQL is not logged.
            tDataTable = OpenDataTable(strSql.ToString)

            AddToLog("GetRiskCategoryChangeRep", strSql.ToString)

            ' An empty result returns Nothing with blndata False. The Finally block still runs.
            If tDataTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            vcRep.m_Report.Database.Tables(0).SetDataSource(tDataTable)
            ' Errors while setting header objects are swallowed so the bound report is still
            ' returned. If one object is missing from the template, the assignments after it are
            ' skipped.
            Try
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Risk Category History Report From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
                ' The formula text is wrapped in quotes so Crystal reads it as a string literal;
                ' branch 12 becomes '12'.
                vcRep.m_Report.DataDefinition.FormulaFields("iBranchCode").Text = "'" & mBranchCode & "'"
            Catch ex As System.Exception

            End Try
            blndata = True
            Return vcRep.m_Report

        Catch ex As System.Exception
            ' Every other failure is wrapped by LANVOVEXError and rethrown.
            Throw LANVOVEXError(ex, "GetRiskCategoryChangeRep", g_modName, True)
        Finally
            ' Only the local references are cleared. The returned report document was already
            ' evaluated and stays with the caller.
            tDataTable = Nothing
            vcRep = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists RiskCategoryHistory entries dated within the range in which the old and new category
    ''' differ, using template 13478. bytRiskType True reads the Tran columns. False reads the
    ''' credit columns aliased to the same names, so the template binds identically. A non-blank
    ''' sRiskSelection further limits rows to those whose old category is in the given list.
    ''' </summary>
    Public Function GetAccountRiskCategoryChangeRep(ByRef blndata As Boolean, ByVal pCurrency As String, ByVal pBaseType As Integer, ByVal stAcNo As Long, ByVal EnAcNo As Long, ByVal mfromDate As Date, ByVal mtoDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal bytRiskType As Boolean = True, Optional ByVal sRiskSelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSql As New StringBuilder
        Dim tDataTable As New DataTable
        Dim vcRep As New clsCallReport
        Dim strCondition As String
        Dim strRiskType As String
        Try

            If vcRep.GetReport(13478, RptFileTypeEnum.CR, True) Then

                If bytRiskType = True Then
                    strRiskType = "h.OldRiskCategoryTran,h.NewRiskCategoryTran "
                    ' Nulls are coalesced to 0 before comparing. For example, old null with new 0
                    ' is not counted as a change, while old 1 with new 2 is.
                    strCondition = GetIsNullForSQL & "(h.OldRiskCategoryTran,0) <> " & GetIsNullForSQL() & "(h.NewRiskCategoryTran,0) "
                    If sRiskSelection.Trim.Length > 0 Then
                        ' GetRiskSelectionList re-emits the selection as parsed integers, so only
                        ' digits and commas reach the SQL. For example, " 1, 3" becomes "1,3".
                        strCondition = strCondition & " and " & GetIsNullForSQL() & "(h.OldRiskCategoryTran,0) in (" & GetRiskSelectionList(sRiskSelection) & ")"
                    End If
                Else
                    strRiskType = "h.OldcrRiskCategory as  OldRiskCategoryTran,h.NewcrRiskCategory as NewRiskCategoryTran "
                    strCondition = GetIsNullForSQL & "(h.OldcrRiskCategory,0) <> " & GetIsNullForSQL() & "(h.NewcrRiskCategory,0) "
                    If sRiskSelection.Trim.Length > 0 Then
                        strCondition = strCondition & " and " & GetIsNullForSQL() & "(h.OldcrRiskCategory,0) in (" & GetRiskSelectionList(sRiskSelection) & ")"
                    End If
                End If

                ' This branch takes its balance from the sum of DepositMaster amounts with status
                ' other than 9, and reports both turnovers as 0. Because the deposit subquery is
                ' inner-joined, an account with no such deposit row does not appear.
                If pBaseType = 7 Or pBaseType = 8 Or pBaseType = 9 Or pBaseType = 16 Then ''7, 8, 9 == Term Deposit Base Code
                    ' strRiskType is spliced between commas so its two columns keep their aliases
                    ' in this position.
                    strSql.Append(" select h.acno,h.EntryDate," & strRiskType & ",a.basetype,a.name, a.actype, at.alphacode, at.CurrencyCode,u.alphacode as OprAlpha,d.DepositAmount as clearbalance,0 as CrTurnOver,0 as DrTurnOver ")
                    strSql.Append(" from RiskCategoryHistory H Left Outer Join Users U on H.EntryOpr=U.Code, Accounts a, AccountType at,(Select AcNo,SUM(DepositAmount) as DepositAmount from DepositMaster d where status<>9 group by AcNo) d ")
                    strSql.Append(" where h.AcNo = a.Acno and a.acno = d.acno and a.CurrencyCode=at.CurrencyCode and a.actype=at.code ")
                    strSql.Append(" and " & strCondition)
                    strSql.Append(" and a.acno between " & stAcNo & " and " & EnAcNo)
                    strSql.Append(" and h.EntryDate between '" & GetDateStringForSQL(mfromDate) & "' and '" & GetDateStringForSQL(mtoDate) & "' ")
                    If pCurrency.Trim <> "" AndAlso pCurrency.Trim.ToUpper <> "ALL" Then
                        strSql.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
                    End If
                    If pBaseType <> 99 Then
                        strSql.Append(" and a.basetype=" & pBaseType - 1)
                    End If
                Else
                    ' For other base types, balance and turnovers come from accountmaster, with
                    ' null turnovers reported as 0.
                    strSql.Append(" select h.acno,h.EntryDate," & strRiskType & ",a.basetype,a.name, a.actype, at.alphacode, at.CurrencyCode,u.alphacode as OprAlpha,am.clearbalance," & GetIsNullForSQL() & "(am.CrTurnOver,0) as CrTurnOver," & GetIsNullForSQL() & "(am.DrTurnOver,0) as DrTurnOver ")
                    strSql.Append(" from RiskCategoryHistory H Left Outer Join Users U on H.EntryOpr=U.Code, Accounts a, AccountType at,accountmaster am")
                    strSql.Append(" where h.AcNo = a.Acno and a.acno = am.acno and a.CurrencyCode=at.CurrencyCode and a.actype=at.code ")
                    strSql.Append(" and " & strCondition)
                    strSql.Append(" and a.acno between " & stAcNo & " and " & EnAcNo)
                    strSql.Append(" and h.EntryDate between '" & GetDateStringForSQL(mfromDate) & "' and '" & GetDateStringForSQL(mtoDate) & "' ")
                    If pCurrency.Trim <> "" AndAlso pCurrency.Trim.ToUpper <> "ALL" Then
                        strSql.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
                    End If
                    ' 99 means every base type. Any other value is reduced by one before matching
                    ' the stored basetype, as in the first report.
                    If pBaseType <> 99 Then
                        strSql.Append(" and a.basetype=" & pBaseType - 1)
                    End If
                End If

            Else
                ' A template that fails to load returns Nothing without touching blndata.
                Exit Function
            End If
            ' Appended after either branch and reached only when the template loaded, so the query
            ' always ends in account order.
            strSql.Append(" Order by h.acno")
            tDataTable = OpenDataTable(strSql.ToString)
            AddToLog("GetRiskCategoryChangeRep", strSql.ToString)
            ' No matching history returns Nothing with blndata False.
            If tDataTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            vcRep.m_Report.Database.Tables(0).SetDataSource(tDataTable)
            ' As in the first report, missing header objects are ignored so the bound report is
            ' still returned.
            Try
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Account Risk Category History Report From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As System.Exception

            End Try
            blndata = True
            Return vcRep.m_Report

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetRiskCategoryChangeRep", g_modName, True)
        Finally
            tDataTable = Nothing
            vcRep = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Splits the selection on commas and parses each trimmed part as a Long, then rebuilds a comma
    ''' list from the parsed values. For example, "1, 02,3" yields "1,2,3". Any part that is not an
    ''' integer throws ArgumentException, including an empty part from "1,,2" or a trailing comma.
    ''' In the caller, that exception is wrapped by LANVOVEXError.
    ''' </summary>
    Private Function GetRiskSelectionList(ByVal sRiskSelection As String) As String
        Dim sbList As New StringBuilder
        For Each strPart As String In sRiskSelection.Split(","c)
            Dim lngValue As Long
            If Not Long.TryParse(strPart.Trim, lngValue) Then
                Throw New ArgumentException("Invalid risk category selection.", "sRiskSelection")
            End If
            If sbList.Length > 0 Then
                sbList.Append(",")
            End If
            sbList.Append(lngValue.ToString())
        Next
        Return sbList.ToString()
    End Function

    ''' <summary>
    ''' Produces one row per clearing bank and transaction date in a bank code range for a single
    ''' branch. Each row carries count and amount pairs for four activity sets: received, returned
    ''' (inward), presented and outward returns. pIsforSummary switches between two Excel templates
    ''' and their row order.
    ''' </summary>
    Public Function GetClgOperation(ByRef blnData As Boolean, _
                                             ByVal mstbankCode As Long, _
                                             ByVal mendBankCode As Long, _
                                             ByVal mworkingdate As Date, _
                                             ByVal mStDate As Date, _
                                             ByVal mEndDate As Date, _
                                             ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, Optional ByVal pIsforSummary As Boolean = False) As ReportDocument

        Dim tmpDataTable As New DataTable
        Dim vcRep As New clsCallReport
        Dim strSql As String
        Dim strTableName As String
        Dim bolGetReport As Boolean

        Try
            ' Only a single-day range on the working date reads dailyTransactions. Otherwise the
            ' table name comes from GetTrnMonthTableName using mStDate alone, so one table serves
            ' the whole range.
            If mStDate = mEndDate And mStDate = mworkingdate Then
                strTableName = "dailyTransactions"
            Else
                Dim vcLocalDB As New DataCommon
                strTableName = GetTrnMonthTableName(mStDate, True)
            End If

            ' Template 13475 is the summary layout and 10326 the detailed one; both are requested
            ' as Excel.
            If pIsforSummary = True Then
                bolGetReport = vcRep.GetReport(13475, RptFileTypeEnum.Excel, True)
            Else
                bolGetReport = vcRep.GetReport(10326, RptFileTypeEnum.Excel, True)
            End If

            ' The query unions four selects, and each left-joins clearingbanks in the code range
            ' to one grouped activity set, with zeros in the other columns. Banks with no activity
            ' yield rows with null trndate, which the outer where removes. The outer group by then
            ' sums the four parts into one row per bank and date. Union takes column names from
            ' its first part, so the repeated TotalRecAmt aliases in later parts do not rename
            ' anything. Dates are embedded in dd-MMM-yyyy form.
            If bolGetReport = True Then

                ''Clearing Check Receiver Net Entry and Check Payer Net Entry
                strSql = " select code,bankname,bankcode," & GetIsNullForSQL() & "(trndate,'') as Trndate," & GetIsNullForSQL() & "(sum(totalChqRec),0) as totalChqRec," & GetIsNullForSQL() & "(sum(totalRecAmt),0) as totalRecAmt, " & GetIsNullForSQL() & "( sum(TotalChqRet),0) as TotalChqRet," & GetIsNullForSQL() & "(sum(TotalRetAmt),0) TotalRetAmt," _
                   & GetIsNullForSQL() & "(sum(TotalChqPresent),0) as TotalChqPresent ," & GetIsNullForSQL() & "(sum(TotalPresentAmt),0) as TotalPresentAmt, " & GetIsNullForSQL() & "(sum(TotalOWRet),0) as TotalOWRet," & GetIsNullForSQL() & "(sum(TotalOWRetAmt),0) TotalOWRetAmt from    " _
                   & "(select k.Code,k.Name as BankName,a.*,0.0  as TotalChqRet,0.00 as TotalRetAmt,0.00 as  TotalChqPresent,0.00  as TotalPresentAmt,0.00 as TotalOWRet ,0.00  as TotalOWRetAmt from clearingbanks k     left outer join (  select  d.BankCode,t.trndate,count(*) as TotalChqRec,sum(t.Amount) as TotalRecAmt  from " & strTableName & " t,trnclgdetails d    where " _
                   & " t.auto = d.auto and t.trndate = d.trndate and d.branchcode = t.branchcode  and t.branchcode = " & mbranchcode & " and t.crdr = 5 and t.type <21 and t.trndate between '" & mStDate.ToString("dd-MMM-yyyy") & "' and '" & mEndDate.ToString("dd-MMM-yyyy") & "' and t.acno not in(select " & GetIsNullForSQL() & "(clearingglac,0) from cities)  group by d.BankCode,t.trndate ) a " _
                   & " on k.code = a.bankcode   where k.Code between " & mstbankCode & " and " & mendBankCode & " union all  select k.Code,k.Name as BankName,b.BankCode,b.trndate,0.0  as TotalRecAmt,0.00 as TotalRecAmt,b.TotalChqRet,b.TotalRetAmt,0.00 as  TotalChqPresent,0.00  as TotalPresentAmt,0.00 as TotalOWRet ,0.00  as TotalOWRetAmt from clearingbanks k     left outer join " _
                   & " (  select d.BankCode,t.trndate,count(*) as TotalChqRet,sum(t.Amount) as TotalRetAmt   from " & strTableName & " t,   inwardreturn d  where    t.acno =d.acno and t.auto = d.dailyauto and t.trndate = d.trndate   and d.branchcode = t.branchcode and t.branchcode = " & mbranchcode & "" _
                   & " and  t.trndate between '" & mStDate.ToString("dd-MMM-yyyy") & "' and '" & mEndDate.ToString("dd-MMM-yyyy") & "' and t.crdr =  5     group by d.BankCode,t.trndate) b on k.code  =b.bankcode   where k.Code between " & mstbankCode & " and " & mendBankCode & " union all  select k.Code,k.Name as BankName,c.BankCode,c.trndate,0.0  as TotalRecAmt,0.00 as TotalRecAmt,0.0  as TotalChqRet,0.00 as TotalRetAmt,c.TotalChqPresent,c.TotalPresentAmt,0.00 as TotalOWRet ,0.00  as TotalOWRetAmt from clearingbanks k     left outer join (  select  d.BankCode,t.trndate,count(*) as TotalChqPresent,sum(t.Amount) as TotalPresentAmt  from " & strTableName & " t,trnclgdetails d    where " _
                   & "t.auto = d.auto and t.trndate = d.trndate and d.branchcode = t.branchcode  and t.branchcode = " & mbranchcode & " and t.crdr = 2   and t.type <21 and t.trndate between '" & mStDate.ToString("dd-MMM-yyyy") & "' and '" & mEndDate.ToString("dd-MMM-yyyy") & "'  group by d.BankCode,t.trndate) c" _
                   & " on k.code   = c.bankcode  where k.Code between " & mstbankCode & " and " & mendBankCode & "" _
                   & " union all  select k.Code,k.Name as BankName,d.bankcode,d.trndate,0.0  as TotalRecAmt,0.00 as TotalRecAmt,0.0  as TotalChqRet,0.00 as TotalRetAmt,0.00 as TotalChqPresent,0.00 as TotalPresentAmt,d.TotalOWRet ,d.TotalOWRetAmt  from clearingbanks k     left outer join" _
                   & " (select d.BankCode,d.trndate,count(*) as TotalOWRet,sum(d.Amount) as TotalOWRetAmt   from  Outwardreturn d   where    d.trndate between '" & mStDate.ToString("dd-MMM-yyyy") & "' and '" & mEndDate.ToString("dd-MMM-yyyy") & "' and  d.branchcode = " & mbranchcode & " group by d.BankCode,d.trndate) d on k.code  = d.bankcode   where k.Code between " & mstbankCode & " and " & mendBankCode & ") a " _
                   & " where trndate is not null group by code,bankname,bankcode,trndate "

                ' The summary is ordered by date and then bank; the detailed report by bank and
                ' then date.
                If pIsforSummary = True Then
                    strSql = strSql & " order by trndate ,code "
                Else
                    strSql = strSql & " order by code,trndate "
                End If

                ' If GetReport returned False, this is skipped, the table stays empty, and the
                ' check below returns Nothing with blnData False.
                tmpDataTable = vcRep.OpenDataTable(strSql, tmpDataTable)

            End If

            If tmpDataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' These header assignments are not guarded. A text object missing from the
                ' template raises an exception, which the outer Catch wraps and rethrows.
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gblBankName & " ," & gblBranchName
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = StrTitle
                CType(vcRep.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = "UserId : " & userid

                Try
                    ' For the detailed layout only, the same rows are also bound to the subreport
                    ' when the template contains it. The collection is cast to
                    ' ReadOnlyCollectionBase to read its Count, and any error in this step is
                    ' ignored.
                    If pIsforSummary = False AndAlso CType(vcRep.m_Report.Subreports, ReadOnlyCollectionBase).Count > 0 AndAlso Not IsNothing(vcRep.m_Report.Subreports.Item("rptClgOperationSumm")) Then
                        vcRep.m_Report.Subreports.Item("rptClgOperationSumm").Database.Tables(0).SetDataSource(tmpDataTable)
                    End If
                Catch ex As System.Exception

                End Try
                ' The main report is bound after the subreport, using the same DataTable instance.
                vcRep.m_Report.Database.Tables(0).SetDataSource(tmpDataTable)
                blnData = True
                Return vcRep.m_Report
            End If

        Catch ex As System.Exception
            ' Unlike the two risk reports, no Finally block clears the locals here; the error is
            ' only wrapped and rethrown.
            Throw LANVOVEXError(ex, "GetClgOperation", g_modName, True)
        End Try

    End Function

#End Region

End Class
