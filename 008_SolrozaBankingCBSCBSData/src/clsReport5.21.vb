' Builds the branch scroll report: a Crystal report listing authorised transactions filtered by
' operator range, amount, record number, account number, currency, transaction kind and
' credit/debit side, with two summaries by account type and by transaction type. On SQL Server it
' first asks DataCommon whether the stored-procedure route is enabled and, if so, returns the
' result of GetScrollBR_SP. Otherwise it builds three SQL strings from the same parameters: a
' detail query, an account-type summary and a transaction-type summary. All three read either
' dailytransactions or a temporary copy of month-table rows made first, and all share one filter
' fragment. The summaries fill two subreports and two formula fields, the detail rows feed the
' main report, and the Finally block drops any temporary table and disposes both data tables.
Option Explicit On

Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class clsReport5


    Inherits clsCommon

    ''' <summary>
    ''' Sets blndata True and returns the filled report when the detail query finds rows. It sets
    ''' blndata False and returns Nothing when there are none. When report 235 fails to load it also
    ''' sets blndata False and returns the default Nothing.
    ''' </summary>
    Public Function GetScrollBr(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mMonthly As Boolean, ByVal mAccountwise As Short, ByVal mSAmt As Decimal, ByVal mEAmt As Decimal, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSRec As Double, ByVal mERec As Double, ByVal mRepind As Short, ByVal mTerminal As Short, ByVal mDetail As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal mSelType As Short, ByVal mSDate As Date, ByVal mEDate As Date, ByVal mblnBnkWiseTotal As Boolean, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal pDayEB As Integer = 0, _
                              Optional ByVal sScrollId As Long = 0, Optional ByVal eScrollId As Long = 0) As ReportDocument
        Dim StrSql As String
        Dim RepTitle As String
        Dim objRs As New DataTable
        Dim objRs1 As New DataTable
        Dim objReport As New clsCallReport
        Dim objDtComm As DataCommon
        Dim blnPrintReport As Boolean = False
        Dim StrHdr As String, strItem As New StringBuilder
        Dim strTrans As New StringBuilder
        ' These start as empty strings so the Trim check in Finally drops a table only when the
        ' monthly branch has named one.
        Dim strTmpTrnFrom As String = "", strTmpFromSqlstring As String = ""
        Dim strTmpInto As String = ""
        Dim strTableName As String
        Dim StrSql1 As New StringBuilder
        Dim strCrCurrency As String
        Const cFrmName As String = "GetScrollBr"
        Dim strTmpTrn As String
        Dim strAcSummary As String
        Dim strSerial As String
        Dim strTmpSummary As String
        Dim dr, dr1 As DataRow
        Try

            ' The stored-procedure route is considered only on SQL Server, and only when
            ' ExecuteByStoredProcedure reports it for GetScrollBrDtls; on Oracle the SQL below is
            ' always used.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                objDtComm = New DataCommon
                blnPrintReport = objDtComm.ExecuteByStoredProcedure(EnumClass.StoredProcedureType.GetScrollBrDtls)
                objDtComm = Nothing

                ' Returning here still runs Finally, but no temporary table exists yet, so only
                ' the empty data tables are disposed.
                If blnPrintReport = True Then
                    Return GetScrollBR_SP(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mMonthly, mAccountwise, mSAmt, mEAmt, mSacno, mEacno, mSRec, mERec, mRepind, mTerminal, mDetail, mWorkingDate, mBranchCode, mSelType, mSDate, mEDate, Userid, TerminalId, pDayEB, sScrollId, eScrollId)
                End If
            End If
            ' The currency range is dropped only when both bounds equal "ALL" in any letter case.
            ' Otherwise both values become BETWEEN bounds, with single quotes doubled so they stay
            ' inside the literals.
            If UCase(pFromCurrency) <> "ALL" Or UCase(pToCurrency) <> "ALL" Then
                strCrCurrency = " a.Currencycode between '" & pFromCurrency.Replace("'", "''") & "' and '" & pToCurrency.Replace("'", "''") & "'"
            Else
                ' The predicate is true for every non-null code, so the fragment can always be
                ' joined with "and" later; rows with a null CurrencyCode do not satisfy it.
                strCrCurrency = " Upper(a.CurrencyCode) = Upper(a.CurrencyCode) "
            End If

            ' GetReport loads template 235 into objReport.m_Report, which every later step writes
            ' into; if it returns False nothing else is built.
            If objReport.GetReport(235, 1, True) Then
                If mMonthly = False Then
                    ' Daily mode reads the live table directly, so no temporary copy is made and
                    ' strTmpTrnFrom stays empty.
                    strTableName = "dailytransactions"
                    strTmpTrn = strTableName
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' The name joins the 12-hour time, a random 0 to 999 and the terminal id.
                        ' For example 10:15:30, random 427 and terminal 12 give
                        ' TmpTrnScBr10153042712. Any table left over under that name is dropped
                        ' before CREATE TABLE AS recreates it.
                        strTmpTrnFrom = "TmpTrnScBr" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        Call DropTableExist(strTmpTrnFrom, True)
                        strTmpFromSqlstring = " Create Table " & strTmpTrnFrom & " AS "
                    Else
                        ' On SQL Server the copy is a # temporary table filled by SELECT INTO, so
                        ' strTmpFromSqlstring stays empty and strTmpInto goes after the column
                        ' list.
                        strTmpTrnFrom = "#TmpTrnScBr" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        strTmpInto = " Into " & strTmpTrnFrom & " "
                    End If
                    ' A range inside one month and year reads that month table,
                    ' and anything else reads the multi-month view.
                    If mSDate.Month = mEDate.Month And mSDate.Year = mEDate.Year Then
                        strTableName = GetTrnMonthTableName(mSDate, True)
                    Else
                        strTableName = "MonthlyTrnView"
                    End If
                    ' From here on the detail and summary queries read the temporary copy instead
                    ' of the month table or view.
                    strTmpTrn = strTmpTrnFrom
                End If


                ' The copy runs only in monthly mode. It applies the operator, amount, record,
                ' currency, account, side, status, type, date and branch filters once, so the
                ' three later queries scan only matching rows.
                If mMonthly = True Then
                    strTrans.Length = 0
                    ' Exactly one of strTmpFromSqlstring and strTmpInto is non-empty, which gives
                    ' CREATE TABLE ... AS SELECT on Oracle and SELECT * INTO on SQL Server.
                    strTrans.Append(" " & strTmpFromSqlstring & " select  * " & strTmpInto & " from " & strTableName & " a where   a.type<26 and a.type>0  and a.operator " & _
                          "between " & Fromuser & " and " & touser & "  ")
                    If TrnType = 1 Then
                        strTrans.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                    ElseIf TrnType = 2 Then
                        strTrans.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                        ' For system-generated entries the type ceiling is raised from 26 to 27 by
                        ' replacing text already in the builder, so type 26 is also copied.
                        strTrans = strTrans.Replace("a.type<26", "a.type<27")
                        If pDayEB = 1 Then
                            strTrans.Append(" and a.VoucherTakenFrom = 195 ")
                        ElseIf pDayEB = 2 Then
                            strTrans.Append(" and a.VoucherTakenFrom in (191,192 ) ")
                        End If
                    End If
                    ' All bounds are numeric values inlined into the SQL; both amount and record
                    ' bounds are inclusive, like the BETWEEN on account number.
                    strTrans.Append(" and a.Currencyamount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " and " & strCrCurrency & " and a.acno between " & mSacno & " and " & mEacno)
                    If mRepind = 1 Then '--Receipts
                        ' mRepind selects the Crdr side: 1 receipts, 3 credit clearing, 2 transfer
                        ' credit, 4 debit cash, 6 debit clearing, and 7, 8, 9 for the paired
                        ' sides. Any other value, such as 0 or 5, falls to the transfer-debit Else
                        ' with Crdr 6.
                        strTrans.Append(" and a.vouchertype <> " & 1038 & " AND A.Crdr=1 ")
                    ElseIf mRepind = 3 Then '--Credit Clearing
                        strTrans.Append(" AND A.Crdr=2 ")
                    ElseIf mRepind = 2 Then '--Transfer credit
                        strTrans.Append(" AND A.Crdr=3 ")
                        ' The scroll range applies only when both bounds are non-zero. For example
                        ' sScrollId 10 with eScrollId 0 adds no scroll filter.
                        If Not sScrollId = 0 And Not eScrollId = 0 Then
                            strTrans.Append(" AND A.ScrollId Between " & sScrollId & " And " & eScrollId)
                        End If
                        strTrans = strTrans.Replace("currencyAmount", "Amount")
                    ElseIf mRepind = 4 Then '--Debit Cash
                        strTrans.Append(" and a.vouchertype <> " & 1038 & " AND A.Crdr=4  ")
                    ElseIf mRepind = 6 Then '--Debit Clearing
                        strTrans.Append(" AND A.Crdr=5 ")

                    ElseIf mRepind = 7 Then '--Transfer both side
                        strTrans.Append(" AND (A.Crdr=3 or A.Crdr=6) ")

                    ElseIf mRepind = 8 Then '--GL Cash Both side
                        strTrans.Append(" AND (A.Crdr=1 or A.Crdr=4) And a.VoucherTakenFrom not in (" & 1038 & ") ")

                    ElseIf mRepind = 9 Then '--Clearing both side
                        strTrans.Append(" AND (A.Crdr=2 or A.Crdr=5) ")

                    Else '--Transfer Debit
                        strTrans.Append(" AND A.Crdr=6 ")
                        If Not sScrollId = 0 And Not eScrollId = 0 Then
                            strTrans.Append(" AND A.ScrollId Between " & sScrollId & " And " & eScrollId)
                        End If
                        strTrans = strTrans.Replace("currencyAmount", "Amount")
                    End If
                    ' Only rows whose Status is null or 0 and whose Authorised flag is 1 are
                    ' copied.
                    strTrans.Append(" AND  " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised = 1")
                    If mSelType <> 0 Then
                        strTrans.Append(" AND A.type=" & mSelType)
                    End If
                    ' mMonthly is always True at this point. Each date bound is added only when it
                    ' differs from the default Date value, so an unset bound leaves that end open.
                    If mMonthly Then
                        If mSDate <> Nothing Then strTrans.Append(" AND  A.TrnDate >= '" & GetDateStringForSQL(mSDate, False) & "'")
                        If mEDate <> Nothing Then strTrans.Append(" AND  A.TrnDate <= '" & GetDateStringForSQL(mEDate, False) & "'")
                    End If
                    ' Any branch other than the head-office code restricts rows by
                    ' TransactionCode; at head office all branches are included.
                    If mBranchCode <> HOBRANCHCODE Then
                        strTrans.Append(" and a.TransactionCode = " & mBranchCode)
                    End If
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        Call ExecuteQuery(strTrans.ToString, True, EnumClass.QueryType.Trans)
                    Else
                        Call ExecuteQuery(strTrans.ToString, False, EnumClass.QueryType.Trans)
                    End If
                End If

                strItem.Length = 0
                ' mDetail and mAccountwise are written into every row as constant columns so the
                ' report layout can read them from the data.
                strItem.Append("select " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn,a.TrnDate,a.branchcode,a.acno as acn, a.actype as atype,p.basetype,p.alphacode as alpha, am.name, t.name as tname,a.tokenid,a.scrollid,")
                strItem.Append("a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate,")
                ' Without departments, constant 0 and blank department columns keep the same
                ' column set, so one report definition serves both cases.
                If DeptStatus = 1 Then
                    strItem.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, ")
                Else
                    strItem.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, ")
                End If
                ' Operator and supervisor codes come from scalar subqueries on users. Clearing
                ' bank and branch names are found through the city of the transaction's branch.
                strItem.Append("(select alphacode from users where code = a.operator) as optr, (select alphacode from users where code = a.supervisor) as super,a.CurrencyAmount as amount,a.entrynode as node,p.basetype as base,a.depositnumber as dpno,t.code as tcode,a.crdr, " & _
                " (select z.name from clearingbanks z, branchmaster y where z.citycode =y.citycode and z.code = tr.bankcode and y.code = a.branchcode) as cname, " & _
                "(select z.name from clearingbranches z, branchmaster y where z.citycode = y.citycode and z.code=tr.branch and z.bankcode=tr.bankcode and y.code = a.branchcode) as bname,a.currencyCode " & _
                "  from " & strTmpTrn & " a, accounts am,accounttype p,transactiontype t, trnclgdetails tr  ")

                If DeptStatus = 1 Then
                    strItem.Append(", branchdepartments BrnDept,users U1")
                End If
                ' Accounts are matched to their account type in the same currency. Clearing
                ' details are joined on record number, account, date and branch, which makes
                ' trnclgdetails a required match for every detail row.
                strItem.Append(" where am.actype = p.code and Upper(p.CurrencyCode) = Upper(am.CurrencyCode) and a.acno =am.acno and t.code = a.type " & _
                " and a.auto = tr.auto and a.acno = tr.acno and a.trndate = tr.trndate  and a.branchcode = tr.branchcode" & _
                " and a.type<26 and a.type>0 and a.operator between " & Fromuser & " and " & touser & "")
                If TrnType = 1 Then
                    strItem.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                ElseIf TrnType = 2 Then
                    strItem.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                    strItem = strItem.Replace("a.type<26", "a.type<27")
                    If pDayEB = 1 Then
                        strItem.Append(" and a.VoucherTakenFrom = 195 ")
                    ElseIf pDayEB = 2 Then
                        strItem.Append(" and a.VoucherTakenFrom in (191,192) ")
                    End If
                End If
                If DeptStatus = 1 Then

                    ' With departments on, each row is tied to its operator's user row and that
                    ' user's branch department; DeptSelection 1 narrows the result to the single
                    ' department DeptVal.
                    strItem.Append(" and userdeptcode=BrnDept.Code  and U1.code = a.operator")
                    If DeptSelection = 1 Then
                        strItem.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If

                ' StrSql holds the filters shared by the detail query and both summaries. It
                ' starts with " and" so it can be appended directly after their other conditions,
                ' and the summaries then cover the same rows as the detail.
                StrSql = " and a.Currencyamount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " and a.acno between " & mSacno & " " & _
                    "and " & mEacno & " and " & strCrCurrency

                If mSelType = 0 Then
                    RepTitle = " All Combine "
                Else
                    RepTitle = " For " & mSelType
                End If
                RepTitle = RepTitle & " As On " & mWorkingDate.ToString("dd-MM-yyyy")
                ' Besides the Crdr side, each choice also requires the matching cash, clearing or
                ' transfer flag on the transaction type, and sets the heading text shown on the
                ' report.
                If mRepind = 1 Then '--Credit Cash
                    StrSql = StrSql & " AND A.Crdr=1 and t.cash =1"
                    StrHdr = "Credit Cash " & RepTitle
                ElseIf mRepind = 3 Then '--Credit Clearing
                    StrSql = StrSql & " AND A.Crdr=2 and t.clearing =1"
                    StrHdr = "Credit Clearing " & RepTitle
                ElseIf mRepind = 2 Then '--Credit Transfer
                    StrSql = StrSql & " AND A.Crdr=3 and t.transfer =1"
                    If Not sScrollId = 0 And Not eScrollId = 0 Then
                        StrSql &= " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    StrHdr = "Credit Transfer " & RepTitle
                ElseIf mRepind = 4 Then '--Debit Cash
                    StrSql = StrSql & " AND A.Crdr=4 and t.cash =1"
                    StrHdr = "Debit Cash " & RepTitle
                ElseIf mRepind = 6 Then '--Debit Clearing
                    StrSql = StrSql & " AND A.Crdr=5 and t.clearing =1 "
                    StrHdr = "Debit Clearing " & RepTitle
                ElseIf mRepind = 7 Then '--Credit/Debit Transfer
                    StrSql = StrSql & " AND (A.Crdr=3 or A.Crdr=6)  and t.transfer =1 "
                    StrHdr = "Credit/Debit Transfer " & RepTitle
                ElseIf mRepind = 8 Then '--Credit/Debit Cash
                    StrSql = StrSql & " AND (A.Crdr=1 or A.Crdr=4)  and t.cash =1 "
                    StrHdr = "Credit/Debit Cash " & RepTitle
                ElseIf mRepind = 9 Then
                    StrSql = StrSql & " AND (A.Crdr=2 or A.Crdr=5)  and t.clearing =1 "
                    StrHdr = "Credit/Debit Clearing " & RepTitle
                Else
                    StrSql = StrSql & " AND A.Crdr=6 and t.transfer =1"
                    If Not sScrollId = 0 And Not eScrollId = 0 Then
                        StrSql &= " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    StrHdr = "Debit Transfer " & RepTitle
                End If
                StrSql = StrSql & " AND " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised in(1)"

                ' A terminal below the head-office code filters by entry node. At or above it, no
                ' terminal filter is applied.
                If mTerminal < HOBRANCHCODE Then
                    StrSql = StrSql & " AND A.entryNode=" & mTerminal
                End If
                If mSelType <> 0 Then
                    StrSql = StrSql & " AND A.type=" & mSelType
                End If
                ' The date range is added again so the fragment is complete when the summaries
                ' reuse it.
                If mMonthly Then
                    StrSql = StrSql & " AND  A.TrnDate >= '" & GetDateStringForSQL(mSDate, False) & "' AND  A.TrnDate <= '" & GetDateStringForSQL(mEDate, False) & "'"
                End If

                If mBranchCode <> HOBRANCHCODE Then
                    StrSql = StrSql & " and a.TransactionCode = " & mBranchCode
                End If
                strItem.Append(StrSql)

                ' Mode 1 orders by currency, transaction type name, account type and account; mode
                ' 2 by currency, account type, transaction type and record number; other values
                ' leave rows unordered. On Oracle the order uses the unqualified names.
                If mAccountwise = 1 Then
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        strItem.Append(" order BY CurrencyCode,tname,AType, acn")
                    Else
                        strItem.Append(" order BY a.CurrencyCode,tname,AType, acn")
                    End If

                ElseIf mAccountwise = 2 Then
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        strItem.Append(" order BY CurrencyCode,AType,tname,AutoNo")
                    Else
                        strItem.Append(" order BY a.CurrencyCode,AType,tname,AutoNo")
                    End If

                End If
                ' The third argument of OpenDataTable follows the database type here and in the
                ' account summary.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    objRs = OpenDataTable(strItem.ToString, "", True)
                Else
                    objRs = OpenDataTable(strItem.ToString, "", False)
                End If
                Call AddToLog("GetScrollBr", strItem.ToString)
                ' An empty detail result stops before any summary is built, and Finally still
                ' drops the temporary table.
                If objRs.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                strAcSummary = ""
                StrSql1.Length = 0
                ' Both aggregates carry the alias Amount, so the loop below reads by position: 0
                ' is the sum, 2 the account name, 3 the alpha code and 4 the count.
                StrSql1.Append("select sum(a.currencyamount)as Amount," & _
                      "a.actype,p.accountname,p.alphacode,count(a.currencyamount)as Amount,a.CurrencyCode ")
                If DeptStatus = 1 Then
                    StrSql1.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName ")
                Else
                    StrSql1.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName ")
                End If
                StrSql1.Append(" from " & strTmpTrn & " a, accounts am,accounttype p,transactiontype t,trnclgdetails at  ")
                If DeptStatus = 1 Then
                    StrSql1.Append(", branchdepartments BrnDept,users U1 ")
                End If
                ' Account types above 2 match on code alone; types 2 and below must also match the
                ' row's currency.
                StrSql1.Append(" where am.actype = p.code and Upper(am.currencycode) = Upper(p.currencycode) and ((a.actype=p.code and a.actype>2) or (a.actype=p.code and a.actype<=2 and Upper(a.currencycode)=Upper(p.currencycode)))and " & _
                      " am.acno = a.acno and t.code = a.type " & _
                      " and a.type<26 and a.auto=at.auto and a.acno=at.acno and a.trndate=at.trndate and a.branchcode=at.branchcode " & _
                      " and a.type>0 and a.operator between " & Fromuser & " and " & touser & " " & StrSql)
                If TrnType = 1 Then
                    StrSql1.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                ElseIf TrnType = 2 Then
                    StrSql1.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                    StrSql1 = StrSql1.Replace("a.type<26", "a.type<27")
                    If pDayEB = 1 Then
                        StrSql1.Append(" and a.VoucherTakenFrom = 195 ")
                    ElseIf pDayEB = 2 Then
                        StrSql1.Append(" and a.VoucherTakenFrom in (191,192) ")
                    End If
                End If
                If DeptStatus = 1 Then

                    StrSql1.Append(" and userdeptcode=BrnDept.Code  and U1.code = a.operator")
                    If DeptSelection = 1 Then
                        StrSql1.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If
                ' When department columns are selected they are added to the GROUP BY, so totals
                ' are split per department as well as per account type and currency.
                If DeptStatus = 1 Then
                    StrSql1.Append(" group by BrnDept.code,BrnDept.descr,a.actype,p.alphacode,p.accountname,a.CurrencyCode")
                Else
                    StrSql1.Append(" group by a.actype,p.alphacode,p.accountname,a.CurrencyCode")
                End If
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    objRs1 = OpenDataTable(StrSql1.ToString, "", True)
                Else
                    objRs1 = OpenDataTable(StrSql1.ToString, "", False)
                End If
                Call AddToLog("GetScrollBr-Summ", StrSql1.ToString)
                ' The account summary table feeds the AccountSummaryA4 subreport and is also
                ' rendered as text for the AcSummary formula.
                objReport.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(objRs1)

                If objRs1.Rows.Count = 0 Then
                    objReport.m_Report.DataDefinition.FormulaFields("AcSummary").Text = ""
                Else
                    With objRs1
                        For Each dr In objRs1.Rows
                            ' Each line pads or cuts the alpha code to 5 and the name to 30, then
                            ' adds " -", the currency, the count right-aligned in 5 and the sum
                            ' right-aligned in 15 with two decimals. For example count 12 and sum
                            ' 4500.5 give "   12" and "        4500.50".
                            strSerial = Left(dr(3) + Space(5), 5) & " " & Left(dr(2) + Space(30), 30)
                            strTmpSummary = " -" & dr("currencycode") & Right(Space(5) & VB6.Format(dr(4), "0"), 5) & " " & Right(Space(15) & VB6.Format(dr(0), "#0.00"), 15)
                            strAcSummary = strAcSummary & strSerial & strTmpSummary & vbCrLf
                        Next
                        ' The accumulated lines, each ending in vbCrLf, are passed through
                        ' getlinebreak before they become the formula text.
                        objReport.m_Report.DataDefinition.FormulaFields("AcSummary").Text = getlinebreak(strAcSummary)
                    End With
                End If

                StrSql1.Length = 0
                ' Here the positions are 0 for the sum, 1 for the transaction type name and 2 for
                ' the count; both aggregates again share the alias Amount.
                StrSql1.Append("select sum(a.currencyamount)as Amount,t.name,count(a.Currencyamount)as Amount,a.CurrencyCode ")
                If DeptStatus = 1 Then
                    StrSql1.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName ")
                Else
                    StrSql1.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName ")
                End If
                ' Like the detail and the account summary, this summary joins trnclgdetails, so
                ' it counts only entries that have a clearing detail.
                StrSql1.Append(" from " & strTmpTrn & " a, accounts am,accounttype p,transactiontype t,trnclgdetails at  ")
                If DeptStatus = 1 Then
                    StrSql1.Append(", branchdepartments BrnDept,users U1 ")
                End If
                ' No space is needed before StrSql because the fragment begins with a leading
                ' space.
                StrSql1.Append(" where am.actype = p.code and Upper(am.currencycode) = Upper(p.currencycode) and ((a.actype=p.code and a.actype>2) or (a.actype=p.code and a.actype<=2 and  Upper(a.currencycode)=Upper(p.currencycode)))and " & _
                      " am.acno = a.acno and t.code = a.type and a.type<26 and a.type>0 " & _
                      " and a.auto=at.auto and a.acno=at.acno and a.trndate=at.trndate and a.branchcode=at.branchcode " & _
                      " and a.operator between " & Fromuser & " and " & touser & "" & StrSql)
                If TrnType = 1 Then
                    StrSql1.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                ElseIf TrnType = 2 Then
                    StrSql1.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0)=1 ")
                    StrSql1 = StrSql1.Replace("a.type<26", "a.type<27")
                    If pDayEB = 1 Then
                        StrSql1.Append(" and a.VoucherTakenFrom = 195 ")
                    ElseIf pDayEB = 2 Then
                        StrSql1.Append(" and a.VoucherTakenFrom in (191,192) ")
                    End If
                End If
                If DeptStatus = 1 Then

                    StrSql1.Append(" and userdeptcode=BrnDept.Code  and U1.code = a.operator")
                    If DeptSelection = 1 Then
                        StrSql1.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If
                ' Grouping by transaction type name and currency gives one summary line per type
                ' and currency, split by department when departments are on.
                If DeptStatus = 1 Then
                    StrSql1.Append(" group by BrnDept.code,BrnDept.descr,t.name,a.CurrencyCode ")
                Else
                    StrSql1.Append(" group by t.name,a.CurrencyCode ")
                End If
                ' The text buffers are reset because the transaction summary reuses the variables
                ' filled by the account summary loop.
                strSerial = ""
                strTmpSummary = ""
                strAcSummary = ""
                Call AddToLog("GetScrollBr-Summm", StrSql1.ToString)

                objRs1 = OpenDataTable(StrSql1.ToString, "", True)
                ' This table feeds the RecordwiseSummaryA4 subreport and the TrnSummary formula
                ' text.
                objReport.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(objRs1)

                If objRs1.Rows.Count = 0 Then
                    objReport.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = ""
                Else
                    With objRs1
                        For Each dr1 In objRs1.Rows
                            ' The type name is padded or cut to 30 characters, followed by the
                            ' same currency, count and amount layout as the account summary.
                            strSerial = Left(dr1(1) + Space(30), 30)
                            strTmpSummary = " -" & dr1("currencycode") & Right(Space(5) & VB6.Format(dr1(2), "0"), 5) & " " & Right(Space(15) & VB6.Format(dr1(0), "#0.00"), 15)
                            strAcSummary = strAcSummary & strSerial & strTmpSummary & vbCrLf
                        Next
                    End With
                    objReport.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = getlinebreak(strAcSummary)
                End If

                ' The heading is finished only after both summaries, adding the account range and,
                ' in monthly mode, the date range as SQL date strings.
                StrHdr = StrHdr & " For Account Between " & mSacno & " And " & mEacno
                If mMonthly Then StrHdr = StrHdr & " And Date From : " & GetDateStringForSQL(mSDate, False) & " To : " & GetDateStringForSQL(mEDate, False)

                ' Only a terminal equal to the head-office code is shown as all terminals; any
                ' other value is printed as a terminal number.
                If mTerminal = HOBRANCHCODE Then StrHdr = StrHdr & ", For All Terminals" Else StrHdr = StrHdr & ", For Terminal No: " & mTerminal

                ' Failures while setting the heading text objects are caught and ignored, so the
                ' report is still returned with the data already bound.
                Try
                    DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtbk"), TextObject).Text = gStrRepHeader
                    DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                    ' The operating date, today's date and the current time are written as
                    ' dd/MM/yyyy and HH:mm.
                    DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("Text11"), TextObject).Text = "Oper Dt:" & mWorkingDate.ToString("dd/MM/yyyy") & " Sys Dt:" & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = StrHdr
                    ' The caption of the Text9 column reads Scroll Id only for debit clearing, and
                    ' Token Id for every other report.
                    If mRepind = 6 Then
                        DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("Text9"), TextObject).Text = "Scroll Id"
                    Else
                        DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("Text9"), TextObject).Text = "Token Id"
                    End If
                    If mDetail <> 1 Then
                        DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtbk"), TextObject).Text = gStrRepHeader
                        DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                        DirectCast(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = StrHdr
                    End If

                Catch exp As Exception

                End Try
                ' The detail rows are bound to the main report last, after both subreports and the
                ' heading text.
                objReport.m_Report.Database.Tables(0).SetDataSource(objRs)
                ' blndata is set only on this successful path; every other exit leaves it False or
                ' returns before this line.
                blndata = True
                Return objReport.m_Report
            Else
                blndata = False
            End If
        Catch exp As Exception
            ' Any error is wrapped by LANVOVEXError with the method name and the module name and
            ' then rethrown to the caller.
            Throw LANVOVEXError(exp, cFrmName, g_modName, True)
        Finally
            ' The temporary table is dropped on every exit path once it has been named, including
            ' an empty result and an error.
            If strTmpTrnFrom.Trim <> "" Then Call DropTableExist(strTmpTrnFrom, True)
            objReport = Nothing
            ' Both data tables are cleared and disposed here after the report has been bound, on
            ' every exit path including the early returns.
            If Not IsNothing(objRs) Then
                objRs.Clear()
                objRs.Dispose()
                objRs = Nothing
            End If
            If Not IsNothing(objRs1) Then
                objRs1.Clear()
                objRs1.Dispose()
                objRs1 = Nothing
            End If
        End Try
    End Function

End Class
