' Builds core-banking report data by composing SQL text, loading it into a DataTable through the
' inherited OpenDataTable, and, for the three methods that return a ReportDocument, binding that
' table to a Crystal template fetched through clsCallReport. Each of those three methods first
' asks clsCallReport.GetReport for a template by id. It then builds and runs the query, logs it
' with AddToLog, sets header text objects from gStrRepHeader, the user and terminal, and a title,
' and calls SetDataSource on the template's first table. The ByRef Boolean tells the caller
' whether data was bound; the large borrower and risk category reports return Nothing with it
' False when no rows come back. GetImpressAcView returns the raw DataTable with no template, and
' every method rewraps errors through LANVOVEXError with its own name and g_modName.
Imports System.Text
Imports System.Collections.Generic
Imports System.Globalization
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.Functions
Partial Public Class ClsReport1
    Inherits clsCommon

#Region "General Report declarations"
#End Region
#Region "FD Report"
    ''' <summary>
    ''' Summarises deposit balances per branch and scheme from depositMaster and places them beside
    ''' the branchglpl closing balances of the scheme's GL accounts. A pScheme of 0 keeps every
    ''' scheme whose code is nonzero. blndata is set True on every normal return, even when the
    ''' table is empty.
    ''' </summary>
    Public Function GetFDBalanceBookForDiff(ByRef blndata As Boolean, ByVal pScheme As Int32, _
                                               ByVal mWorkingDate As Date, ByVal mBranchCode As Long, _
                                               ByVal terminalid As Integer, ByVal userid As String) As ReportDocument
        Dim StrQry As String
        Dim objCallReport As New clsCallReport
        Dim dTable As New DataTable
        Try
            ' The query is only composed after template 13636 loads, and only RDBMSType 1 has SQL
            ' text here; type 2 gets a single blank.
            If objCallReport.GetReport(13636, RptFileTypeEnum.Crystal, True) Then
                If SqP.RDBMSType = 1 Then
                    ' Each amount is netted against its part-withdrawal counterpart, with nulls
                    ' read as 0. For example, deposit 10000 with part withdrawal 2000, interest
                    ' 800 with 100 due on withdrawal, paid 300 with 50 paid on withdrawal, tax 40
                    ' with 10 on withdrawal, and excess 5 give 8000 + 700 - 250 - 30 + 5 = 8425.
                    ' odue repeats the same formula for rows with an OverdueDate and adds 0 for
                    ' the rest. Accounts or deposits with status 9 are left out.
                    StrQry = "select am.branchcode,at.code,at.CurrencyCode,at.AccountName,at.AlphaCode," & _
                        "sum( " & _
                        "(IsNull(am.depositamount,0)-IsNull(am.PartWithdrawal,0))+(IsNull(am.InterestAmount,0)-IsNull(am.PartwithdrawalDue,0))-(IsNull(am.Interestpaid,0)-IsNull(am.PartwithdrawalPaid,0))-(IsNull(am.CummulativeTax,0)-IsNull(am.PartwithdrawalTax,0))+IsNull(am.ExcessInterest,0)" & _
                        ") as NetBalance,   " & _
                        "sum(IsNull(am.depositamount,0)) as NetDeposit, " & _
                        "sum((IsNull(am.InterestAmount,0)-IsNull(am.PartwithdrawalDue,0))-(IsNull(am.Interestpaid,0)-IsNull(am.PartwithdrawalPaid,0))) as NetInterest,   " & _
                        "sum(IsNull(am.InterestAmount,0)) as dueinterest," & _
                        "sum(IsNull(am.interestpaid,0)) as paidinterest, " & _
                        "sum((IsNull(am.CummulativeTax,0)-IsNull(am.PartwithdrawalTax,0))) as NetTax,   " & _
                        "sum(case when am.OverdueDate is not null then (isnull(am.depositamount,0)-isnull(am.PartWithdrawal,0))+(isnull(am.InterestAmount,0)-isnull(am.PartwithdrawalDue,0))-(isnull(am.Interestpaid,0)-isnull(am.PartwithdrawalPaid,0))-(isnull(am.CummulativeTax,0)-isnull(am.PartwithdrawalTax,0))+isnull(am.ExcessInterest,0) else 0 end) as odue,  " & _
                        "sum(case when OverdueDate is not null then isnull(am.ExcessInterest,0) else 0 end) as odueint,   " & _
                        "(select IsNull(x.closingbalance,0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.GLAccountNumber)) as MasterBal,   " & _
                        "(select IsNull(x.closingbalance,0) from branchglpl x where x.branchcode =am.branchcode and at.GLAccountNumber<>at.interestpayableAccount and x.acno = (at.interestpayableAccount)) as MasterInt,   " & _
                        "(select IsNull(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.tdspayableGlAccount)) as MasterTax,   " & _
                        "(select IsNull(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.OverdueGLAccount)) as MasterOdue,   " & _
                         "(select IsNull(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and at.OverdueGLAccount<>at.OverdueIntGLAccount and x.acno = (at.OverdueIntGLAccount)) as MasterOdInt " & _
                         " from depositMaster am ,accounttype at, accounts a where " & _
                        "am.acno = a.acno And a.AcType = at.Code And a.CurrencyCode = at.CurrencyCode " & _
                        " and at.CurrencyCode = a.CurrencyCode   and IsNull(a.status,0)<>9 and IsNull(am.status,0) <>9 and at.code <>0 "
                    ' Numeric arguments are concatenated straight into the SQL; with pScheme 0 no
                    ' scheme filter is added.
                    If pScheme <> 0 Then
                        StrQry &= " and at.code = " & pScheme
                    End If
                    ' 9999 acts as the all-branches value, so no branch filter is added for it.
                    If mBranchCode <> 9999 Then
                        StrQry &= " and am.branchcode = " & mBranchCode
                    End If
                    ' The GL account columns are grouped on so the correlated branchglpl
                    ' subqueries in the select list may reference them. MasterInt is null when the
                    ' interest payable account is the deposit GL account, and MasterOdInt likewise
                    ' when both overdue accounts match, so one ledger balance is not reported
                    ' twice.
                    StrQry &= "  group by am.branchcode,at.code,at.CurrencyCode,at.AccountName,at.AlphaCode,at.GLAccountNumber,at.interestpayableAccount,at.OverdueGLAccount,at.OverdueIntGLAccount ,at.tdspayableGlAccount " & _
                            " order by am.branchcode ,at.code "
                ElseIf SqP.RDBMSType = 2 Then
                    StrQry = " "
                End If
            End If
            ' The query is logged under the name GetFDBalanceBook both before and after it runs.
            AddToLog("GetFDBalanceBook", StrQry)
            ' SQL Server uses the OpenDataTable overload without a table argument; other database
            ' types pass the existing dTable into the other overload.
            If Me.DBType = DataBaseTypeEnum.SQLSERVER Then
                dTable = OpenDataTable(StrQry, "", False)
            Else
                dTable = OpenDataTable(StrQry, dTable, "", True)
            End If
            AddToLog("GetFDBalanceBook", StrQry)
            ' Header text is best effort. If the template lacks any named object, the remaining
            ' assignments are skipped, the exception is swallowed, and the data is still bound.
            Try
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("Text10"), TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("Text11"), TextObject).Text = "System Date : " & mWorkingDate
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("Text15"), TextObject).Text = "User : " & Trim(userid) & "/" & Trim(Str(terminalid))
                ' The title carries pScheme as passed, so it reads 0 when no scheme filter
                ' applied.
                Dim reportHeader As String = "FD Balance Book Summary For All Branch For Scheme " & pScheme & " as on " & mWorkingDate
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("text16"), TextObject).Text = reportHeader
            Catch ex As Exception

            End Try
            ' Only the template's first table receives the data, and the ReportDocument returned
            ' is the one held by objCallReport.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dTable)
            blndata = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDBalanceBookForDiff", g_modName, True)
        Finally
        End Try
    End Function
#End Region
#Region "ImprestAcrtView"
    ''' <summary>
    ''' Returns one row per branch imprest GL account with its branchglpl opening and closing
    ''' balances. Four amount columns hold sums of dailytransactions rows whose status is 0 or null
    ''' and whose authorised flag is 1. A currencyCode of ALL, in any letter case, skips the
    ''' currency filter.
    ''' </summary>
    Public Function GetImpressAcView(ByVal currencyCode As String) As DataTable
        Dim qry As New StringBuilder
        Dim dt As DataTable
        Try
            qry.Append(" select bh.branchcode,bh.imprestglac,a.name,b.closingbalance,b.openingbalance,cd.amount cashdebit, ")
            qry.Append(" cc.amount cashcredit,td.amount transferdebit,tc.amount trasfercredit ")
            qry.Append(" from branchhoaccounts bh ")
            qry.Append(" inner join accounts a on bh.ImprestGLAC  = a.acno ")
            ' A null currencyCode raises on ToUpper, and the exception is rewrapped by
            ' LANVOVEXError.
            If currencyCode.ToUpper <> "ALL" Then
                ' The currency test sits in the inner join condition, so imprest accounts in other
                ' currencies drop out of the result entirely. The code is upper-cased and any
                ' quote is doubled.
                qry.Append(" and a.currencycode='" & currencyCode.ToUpper.Replace("'", "''") & "' ")
            End If
            qry.Append(" inner join branchglpl b on bh.ImprestGLAC  = b.acno and bh.branchcode = b.branchcode ")
            ' Each of the four left joins pre-aggregates dailytransactions per branch and account
            ' for a single crdr value: 4 feeds cashdebit, 1 cashcredit, 6 transferdebit and 3
            ' trasfercredit. The outer join keeps accounts with no matching movement, and their
            ' amount columns come back null rather than 0.
            qry.Append(" left outer join (select d.branchcode,d.acno,crdr,sum(amount) amount ")
            qry.Append(" from dailytransactions d inner join branchhoaccounts b on d.acno = b.ImprestGLAC and d.branchcode = b.branchcode and d.crdr = (4) and isnull(d.status,0)=0 and d.authorised=1 ")
            qry.Append(" group by d.branchcode,d.acno,crdr) cd on bh.imprestglac = cd.acno and bh.branchcode = cd.branchcode  ")
            qry.Append(" left outer join (select d.branchcode,d.acno,crdr,sum(amount) amount ")
            qry.Append(" from dailytransactions d inner join branchhoaccounts b on d.acno = b.ImprestGLAC and d.branchcode = b.branchcode  and d.branchcode = b.branchcode  and d.crdr = (1) and isnull(d.status,0)=0 and d.authorised=1 ")
            qry.Append(" group by d.branchcode,d.acno,crdr) cc on bh.imprestglac = cc.acno and bh.branchcode = cc.branchcode  ")
            qry.Append(" left outer join (select d.branchcode,d.acno,crdr,sum(amount) amount ")
            qry.Append(" from dailytransactions d inner join branchhoaccounts b on d.acno = b.ImprestGLAC and d.branchcode = b.branchcode  and d.crdr = (6) and isnull(d.status,0)=0 and d.authorised=1 ")
            qry.Append(" group by d.branchcode,d.acno,crdr) td on bh.imprestglac = td.acno and bh.branchcode = td.branchcode  ")
            qry.Append(" left outer join (select d.branchcode,d.acno,crdr,sum(amount) amount ")
            qry.Append(" from dailytransactions d inner join branchhoaccounts b on d.acno = b.ImprestGLAC and d.branchcode = b.branchcode  and d.crdr = (3) and isnull(d.status,0)=0 and d.authorised=1 ")
            qry.Append(" group by d.branchcode,d.acno,crdr) tc on bh.imprestglac = tc.acno and bh.branchcode = tc.branchcode  ")
            qry.Append(" order by bh.branchcode,bh.imprestglac ")
            dt = OpenDataTable(qry.ToString, "", True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetImpressAcView", g_modName, True)
        End Try
    End Function

#End Region

#Region "Large Borrower Statement"
    ''' <summary>
    ''' Lists accounts of the chosen base type with principal as at mgetDate, NPA classification and
    ''' provision, limit details, loandetails dues, the current rate and the regulatory capital
    ''' amount. The account number range always applies; currency, type, opening date and branch
    ''' filters are optional. With no rows the method returns Nothing and blnData False.
    ''' </summary>
    Public Function GetLargeBorrowerReport(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcNo As Long, ByVal pTAcNo As Long, _
   ByVal intFromAcType As Integer, ByVal intToAcType As Integer, ByVal pBaseType As String, ByVal fromDate As DateTime, ByVal toDate As DateTime, _
   ByVal mgetDate As DateTime, ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
   ByVal userid As String, ByVal terminalid As Integer, Optional ByVal reportId As Integer = 0, Optional ByVal reportTitle As String = "", Optional ByVal oBasetype As Short = 0) As ReportDocument

        Dim baseType As String
        Dim StrQry As String
        Dim strCondition As String = String.Empty
        Dim objRpt As New clsCallReport
        Dim dTable As New DataTable
        Dim saValue As Decimal = 0
        Try
            ' BorrowingAccounts expands to base types 4 and 5 for the IN clause; any other
            ' oBasetype, including the default 0, becomes a single value.
            If oBasetype = BaseTypeEnum.BorrowingAccounts Then
                baseType = "4,5"
            Else
                baseType = oBasetype
            End If

            ' Both bounds are always applied, so an inverted range yields no rows.
            strCondition = " and a.acno between " & pFAcNo & " and " & pTAcNo
            ' Currency is filtered only when pCurr is neither ALL nor empty, and quotes in it are
            ' doubled.
            If Not (pCurr = "ALL") And Not (pCurr = "") Then
                strCondition &= " and a.CurrencyCode = '" & pCurr.Replace("'", "''") & "'"
            End If
            ' The type range applies only when both ends are positive; 0 on either side keeps
            ' every type.
            If intFromAcType > 0 And intToAcType > 0 Then
                strCondition &= " And A.AcType between " & intFromAcType & " and " & intToAcType & " "
            End If
            ' Date.MinValue, the value of an unset DateTime, turns off the opening-date filter, so
            ' both dates must be set for it to apply.
            If fromDate > Date.MinValue AndAlso toDate > Date.MinValue Then
                strCondition &= " And A.Openingdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' "
            End If
            ' The head office code and 9991 see every branch; any other branch code sees only its
            ' own accounts.
            If Not mbranchcode = HOBRANCHCODE And Not mbranchcode = 9991 Then
                strCondition &= " and a.Branchcode = " & mbranchcode
            End If

            ' Takes the amount of the earliest-entered RegulatoryCapital row with status 0. The
            ' value is then embedded as a literal column, so every row carries the same figure.
            saValue = ExecuteScalar(" select top 1 isnull(amount,0) from RegulatoryCapital  where status=0 order by entrydate ", True)

            ' reportId defaults to 0. If GetReport fails, dTable stays empty and the row check
            ' below returns Nothing.
            If objRpt.GetReport(reportId, RptFileTypeEnum.Crystal, True) Then
                StrQry = " Select a.currencycode,at.accountname, isnull(at.IsOpenEndedFD,0) as IsOpenEndedFD ,at.code, am.NPACode , " & _
                    " ( select  ISNULL(l.Name,'') from	NPASubCodeMst l   where(ISNULL(l.NPAcode, 0) = ISNULL(am.NPACode, 0)) " & _
                    " and ISNULL(l.NPASubcode,0) = ISNULL(am.NPASubcode,0)) " & _
                    " as NPASubcodeDescr,  " & _
                    " a.BranchCode,isnull(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name, " & _
                     "  "
                ' When mgetDate is the working date, the live clearbalance is used. Otherwise the
                ' balances history supplies that day's closing balance, failing that the opening
                ' balance of the next later recorded day, and failing that the account's opening
                ' balance. For example, with no row on the 10th and a row on the 12th opening at
                ' 500, Principle is 500.
                If mworkingdate = mgetDate Then
                    StrQry &= " clearbalance as Principle, "
                Else
                    StrQry &= " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(mgetDate, False) & "'), " _
                    & " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(mgetDate, False) & "' order by trndate),a.openingbalance)) as Principle ,"
                End If
                ' sanctionamount sums limits whose status is not 9. LimitExpiryDate and
                ' EffectiveDate take the earliest value among limits with status not 9 and
                ' authorised 0. intrate is the newest-created ratetype 2 rate whose period covers
                ' mgetDate. Accounts with status 9 stay in only if their Closingdate is on or
                ' after mgetDate.
                StrQry &= " am.npadate,isnull(np.amtprorate ,0) as NPAProvision, " _
                & "    isnull((Select sum(Amount) from LimitAccount la where  la.acno = a.acno and isnull(la.status,0) <> 9),0) as sanctionamount,  " _
                & " (Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate,(Select min(renewaldate) from LimitAccount la where  la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as LimitExpiryDate ,  " _
                & " (Select min(effectivedate) from LimitAccount la where  la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as EffectiveDate , " _
                & " isnull((Select Descr From Accountstatus where code = a.status and langid = 'en-US'),(Select Descr From Accountstatus where code = a.status and langid = 'en-US')) as AcStatus,a.Openingdate AS Openingdate,   " _
                & " at.code as AcType,(select top 1 isnull(rate1,0) rate1 from intratemaster where ratetype=2 and acno =  am.acno and '" & GetDateStringForSQL(mgetDate, False) & "'  between startingdate and endingdate order by creationdate desc) intrate," _
                & saValue & " regulatoryCapital  " _
                & ",l.dueprinciple,l.dueinterest,l.duepenal,l.duecharges,l.paidinstalment,l.numberofinst,l.nextinstdate,i.descr industrydescr ,ac.industry,a.basetype " _
                & " from accounts a " _
                & " inner join accountmaster am on a.acno = am.acno" _
                & " inner join accountcodes ac on a.acno = ac.acno " _
                & " inner join customer cs on a.customernumber = cs.code" _
                & " left outer join iNPAParameter np on np.code = am.NPACode and ISNULL(np.NPASubcode,0) = ISNULL(am.NPASubcode,0) " _
                & " and a.actype between startactype and endactype " _
                & " left outer join loandetails l on l.acno = a.acno " _
                & " left outer join industry i on ac.industry = i.code and i.langid='en-US' " _
                & " , Accounttype at " _
                & " where at.code = a.actype and at.currencycode = a.currencycode " _
                & " and ((IsNull(a.status,0) <> 9) or (IsNull(a.status,0)=9 " _
                & " and a.Closingdate >= '" & GetDateStringForSQL(mgetDate, False) & "')) " & strCondition & " and at.basetype in(" & baseType & ") order by at.code "


                dTable = OpenDataTable(StrQry, "", True)
            End If
            AddToLog("GetLargeBorrowerReport", StrQry)
            ' An empty result, including the case where the template never loaded, returns Nothing
            ' with blnData False and binds nothing.
            If dTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            Dim objtextObj As TextObject
            ' Not guarded: a template without RepTitle in this section throws and is wrapped by
            ' LANVOVEXError.
            objtextObj = objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle")
            ' reportTitle is joined to the rest with no separator, so any spacing must come from
            ' the caller. The date is written as dd/MM/yyyy.
            objtextObj.Text = reportTitle & "For AcNo " & pFAcNo & " to " & pTAcNo & " as on " & mgetDate.ToString("dd/MM/yyyy")
            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid

            objRpt.m_Report.Database.Tables(0).SetDataSource(dTable)
            blnData = True
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLargeBorrowerReport", g_modName, True)
        End Try
    End Function
#End Region
#Region "ASCMP-5224"
    ''' <summary>
    ''' Lists accounts with customer address and PAN, a risk category and a turnover, taken from the
    ''' credit side when crDr is 1 or the debit side when crDr is 2. Turnover is the stored turnover
    ''' plus the sum of authorised dailytransactions rows with status 0 on that side. For example,
    ''' crturnover 1000 plus 250 of credit movement gives 1250.
    ''' </summary>
    Public Function GetAccountRiskCategoryReport(ByRef blnData As Boolean, ByVal baseType As Short, ByVal currencyCode As String _
                                      , ByVal fromAcType As Integer, ByVal toAcType As Integer _
                                      , ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer _
                                      , ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                      ByVal userid As String, ByVal terminalid As Integer _
                                      , ByVal pSelection As String, Optional ByVal sAcNo As Long = 0, Optional ByVal eAcNo As Long = 0, Optional ByVal crDr As Short = 0) As ReportDocument
        Dim strIncludeQuery As String
        Dim qry As New StringBuilder
        Dim dt As New DataTable
        Dim objRpt As New clsCallReport
        strIncludeQuery = ""
        Try
            If objRpt.GetReport(13670, RptFileTypeEnum.Crystal, True) Then
                ' A baseType below BaseTypeEnum.All restricts the rows to that one base type; All
                ' or any higher value keeps every base type.
                If baseType < BaseTypeEnum.All Then
                    strIncludeQuery = " and a.basetype=" & baseType
                End If
                qry.Append(" select a.basetype,a.Acno,a.Name, C.Code As CustomerId ,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.pan, ")
                Select Case crDr
                    Case 1
                        ' Categories 1 to 3 get a text description. Any other value, including a
                        ' null read as 0, leaves RiskCategoryDescr null.
                        qry.Append(" ac.RiskCategoryCr RiskCategory,case " & GetIsNullForSQL() & "(ac.RiskCategoryCr,0) when 1 then 'Low Level Risk' when 2 then 'Medium Level Risk' when 3 then 'High Level Risk' end RiskCategoryDescr," & GetIsNullForSQL() & "(ac.crturnover,0)+" & GetIsNullForSQL() & "(crd.amount,0) turnover ")
                    Case 2
                        qry.Append(" ac.RiskCategory,case " & GetIsNullForSQL() & "(ac.RiskCategory,0) when 1 then 'Low Level Risk' when 2 then 'Medium Level Risk' when 3 then 'High Level Risk' end RiskCategoryDescr,c.pan," & GetIsNullForSQL() & "(ac.drturnover,0) + " & GetIsNullForSQL() & "(drd.amount,0) turnover ")
                End Select
                qry.Append(" from accounts a ")
                ' These filters sit in the join condition, so accounts that fail them drop out.
                ' Status 9 accounts and accounts outside the type range are always excluded.
                qry.Append(" inner join customer c on a.CustomerNumber = c.Code and a.Status <> 9 " & strIncludeQuery & " and a.Actype between " & fromAcType & " and " & toAcType)
                ' Equal branch bounds below HOBRANCHCODE use an equality test; every other pair,
                ' including equal bounds at or above it, uses BETWEEN.
                If fromBranchCode = toBranchCode And fromBranchCode < HOBRANCHCODE Then
                    qry.Append(" and a.branchcode=" & fromBranchCode)
                Else
                    qry.Append(" and a.branchcode between " & fromBranchCode & " and " & toBranchCode)
                End If
                ' The account range applies only when both bounds are nonzero.
                If sAcNo <> 0 And eAcNo <> 0 Then
                    qry.Append(" and a.acno Between " & sAcNo & " And " & eAcNo)
                End If
                qry.Append(" inner join accountmaster ac on a.Acno = ac.Acno  ")
                ' Routing pSelection through GetNumericList lets only integers reach the IN list,
                ' and an empty selection leaves the category unfiltered.
                Dim selectionList As String = GetNumericList(pSelection)
                Select Case crDr
                    Case 1
                        If selectionList <> "" Then
                            qry.Append(" and " & GetIsNullForSQL() & "(ac.RiskCategorycr,0) in (" & selectionList & ") ")
                        End If
                        ' Credit-side movement sums crdr values below 4; the debit branch sums
                        ' values above 3.
                        qry.Append(" left outer join (select acno,sum(amount) amount from dailytransactions where crdr < 4 and authorised=1 and status=0 group by acno) crd on a.acno = crd.acno ")
                    Case 2
                        If selectionList <> "" Then
                            qry.Append(" and " & GetIsNullForSQL() & "(ac.RiskCategory,0) in (" & selectionList & ")  ")
                        End If
                        qry.Append(" left outer join (select acno,sum(amount) amount from dailytransactions where crdr > 3 and authorised=1 and status=0 group by acno) drd on a.acno = drd.acno ")
                End Select
                qry.Append(" order by  a.acno ")
                dt = OpenDataTable(qry.ToString, "", True)
            End If
            AddToLog("GetAccountRiskCategoryReport", qry.ToString)
            ' With no rows, or with a template that failed to load, the method returns Nothing and
            ' blnData False.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            Try
                ' A non-empty pSelection titles the report as a risk category register with its
                ' branch and type ranges. An empty one titles it as a PEP register with only the
                ' date. Missing text objects are ignored, as in the FD report.
                If Not pSelection = "" Then
                    CType(objRpt.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Account Risk Category Register For Date " & mworkingdate.ToString("dd/MM/yyyy") & " ,Branch Code " & fromBranchCode & " to " & toBranchCode & " ,Ac type :" & fromAcType & " to " & toAcType
                Else
                    CType(objRpt.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "PEP Register For Date " & mworkingdate.ToString("dd/MM/yyyy")
                End If

                CType(objRpt.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(objRpt.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
            Catch ex As Exception

            End Try
            ' The data is bound after the header step even when that step failed partway.
            objRpt.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountRiskCategoryReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Normalises a comma-separated list into invariant-culture integers joined by commas and drops
    ''' blank items. For example, " 3, ,-1,+2" gives "3,-1,2". A null or empty input returns "". A
    ''' decimal or thousands separator makes Integer.Parse throw FormatException, and a value
    ''' outside Int32 throws OverflowException; the caller rewraps either one.
    ''' </summary>
    Private Function GetNumericList(ByVal values As String) As String
        Dim items As New List(Of String)
        If String.IsNullOrEmpty(values) Then
            Return ""
        End If
        For Each item As String In values.Split(","c)
            If item.Trim() <> "" Then
                ' Trimming comes first because AllowLeadingSign admits no surrounding whitespace.
                items.Add(Integer.Parse(item.Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", items.ToArray())
    End Function
#End Region
End Class
