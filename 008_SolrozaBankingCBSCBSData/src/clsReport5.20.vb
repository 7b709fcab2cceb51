' Builds a Crystal Reports scroll of authorised transactions. The rows are filtered by operator
' range or list, amount, record number, account range, currency, transaction type, Crdr mode,
' terminal, branch and, if chosen, department. On SQL Server with the monthly stored procedure
' enabled, the work is handed to GetScroll_SP. Otherwise a monthly run first copies the matching
' rows from a month table or view into a temporary table. The detail query and two summary queries
' (by account type and by transaction type) then read that table, or dailytransactions for a daily
' run. The summaries feed subreports and fixed-width formula text, and Finally drops the temporary
' table and releases the data tables.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns the filled report and sets blndata to True only on full success. It returns Nothing,
    ''' leaving blndata untouched, when GetReport fails or the detail query finds no rows. The same
    ''' filter text is rebuilt separately for the temp-table fill, the detail query and both
    ''' summaries, so a change to one filter usually has to be made in all four places.
    ''' </summary>
    Public Function GetScroll(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mMonthly As Boolean, ByVal mAccountwise As Short, ByVal mSAmt As Decimal, ByVal mEAmt As Decimal, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSRec As Double, ByVal mERec As Double, ByVal mRepind As Short, ByVal mTerminal As Short, ByVal mDetail As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal mSelType As Short, ByVal mSDate As Date, ByVal mEDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal pDayEB As Integer = 0, Optional ByVal pInclueOtherBr As Boolean = False, Optional ByVal mOnlyATMVoucher As Boolean = False, Optional ByVal sScrollId As Int64 = 0, Optional ByVal eScrollId As Int64 = 0, Optional ByVal selectedUserList As String = "") As ReportDocument
        Dim rsData As New DataTable
        Dim rsData2 As New DataTable
        Dim rptScroll As New clsCallReport
        Dim mStrQuery As New StringBuilder
        Dim mCurCrit As String
        Dim mTempStrMain As New StringBuilder
        Dim mGroupBy As String
        Dim mSubheader As String
        Dim mTempTable As String = ""
        Dim mToTempTable As String = ""
        Dim mToSelect As String = ""
        Dim mStrAccSummary As New StringBuilder
        Dim mEnableJoin As Boolean
        Dim mRepSecondTitle As String
        Dim mStrSelTempTable As String

        Dim mStrCurQuery As String
        Dim mStrAllCurQuery As String = ""
        Try
            Dim mBranchTerm As String = ""

            ' A non-empty user list becomes an IN list after the regex removes every character
            ' except digits, commas and whitespace. For example, "12, 15;x" becomes "12, 15".
            ' mBranchTerm is reused in all four queries so they share one operator filter.
            If selectedUserList.Trim.Length > 0 Then
                mBranchTerm = " a.operator in (" & System.Text.RegularExpressions.Regex.Replace(selectedUserList, "[^0-9,\s]", "") & ")"
            Else
                ' Without a list the operator filter is the inclusive numeric range
                ' Fromuser..touser.
                mBranchTerm = " a.operator between " & Fromuser & " and " & touser
            End If


            ' Only SQL Server checks the monthly stored-procedure switch. When DataCommon reports
            ' it enabled, the whole result comes from GetScroll_SP, and the GoTo leaves the Try,
            ' which still runs Finally; mTempTable is empty at that point, so nothing is dropped.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                Dim DB As New DataCommon
                mEnableJoin = DB.ExecuteByStoredProcedure(StoredProcedureType.MonthlyReportSP)
                DB = Nothing
                If mEnableJoin Then
                    GetScroll = GetScroll_SP(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mMonthly, mAccountwise, mSAmt, mEAmt, mSacno, mEacno, mSRec, mERec, mRepind, mTerminal, mDetail, mWorkingDate, mBranchCode, mSelType, mSDate, mEDate, Userid, TerminalId, pDayEB, sScrollId, eScrollId)
                    GoTo EventExitSub
                End If
            End If

            ' A currency range applies when either bound differs from "ALL", compared
            ' case-insensitively. Otherwise a clause that compares the column with itself keeps
            ' the same "and ..." shape, so later concatenation stays valid SQL.
            If UCase(pFromCurrency) <> "ALL" Or UCase(pToCurrency) <> "ALL" Then
                mStrCurQuery = " and  a.Currencycode between '" & Replace(pFromCurrency, "'", "''") & "' and '" & Replace(pToCurrency, "'", "''") & " '"
            Else
                mStrCurQuery = "and Upper(a.CurrencyCode) = Upper(a.CurrencyCode) "
            End If
            ' Daily runs query dailytransactions directly and create no temporary table.
            If mMonthly = False Then
                mStrSelTempTable = "dailytransactions"
            Else
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The temp-table name joins the time (hhmmss), a random 0–999 and the terminal
                    ' id. For example, 10:15:30, Rnd 0.4213 and terminal 7 give
                    ' "TmpTrn1015304217". Any table already under that name is dropped before
                    ' CREATE TABLE ... AS runs. Oracle always reads the month table of mSDate.
                    mTempTable = "TmpTrn" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                    DropTableExist(mTempTable, True)
                    mToTempTable = " Create Table " & mTempTable & " AS "
                    mStrSelTempTable = GetTrnMonthTableName(mSDate, True)
                Else
                    ' On SQL Server the "#" prefix makes a session-local temp table, and mToSelect
                    ' places "Into <table>" between the select list and FROM.
                    mTempTable = "#TmpTrn" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                    mToSelect = " Into " & mTempTable & " "
                    ' A range inside one calendar month reads that month's table. A range that
                    ' crosses months, such as the 5th of one month to the 20th of the next, reads
                    ' MonthlyTrnView.
                    If mSDate.Month = mEDate.Month And mSDate.Year = mEDate.Year Then
                        mStrSelTempTable = GetTrnMonthTableName(mSDate, True)
                    Else
                        mStrSelTempTable = "MonthlyTrnView"
                    End If
                End If
            End If

            ' Report 78 is loaded with its path. If loading fails, the whole body is skipped and
            ' the function returns its default Nothing.
            If rptScroll.GetReport(78, RptfileTypeEnum.WITHPATH, True) = True Then
                If mMonthly Then
                    mTempStrMain.Length = 0
                    ' With pDayEB = 1 the rows are left-joined to DayBeginTDBatchNumber on
                    ' trndate, so the TrnType 2 filter below can compare tdbatchnumber values.
                    ' Both forms keep only type 1 through 25.
                    If pDayEB = 1 Then
                        mTempStrMain.Append(" " & mToTempTable & "  select  a.* " & mToSelect & " from " & mStrSelTempTable & " a left outer join DayBeginTDBatchNumber dbtd on dbtd.trndate = a.trndate where   a.type<26 and a.type>0  ")
                    Else
                        mTempStrMain.Append(" " & mToTempTable & "  select  * " & mToSelect & " from " & mStrSelTempTable & " a where   a.type<26 and a.type>0  ")
                    End If

                    ' Scope rule shared by all four queries. Without other branches, ATM-voucher
                    ' mode replaces the operator filter with VoucherTakenFrom = 1008. With other
                    ' branches, rows pass on the operator filter or when branchcode differs from
                    ' transactioncode.
                    If Not pInclueOtherBr Then
                        If mOnlyATMVoucher Then
                            mTempStrMain.Append(" and a.VoucherTakenFrom = 1008")
                        Else
                            mTempStrMain.Append(" and " & mBranchTerm)
                        End If
                    Else
                        mTempStrMain.Append(" and " & IIf(mOnlyATMVoucher, "a.VoucherTakenFrom = 1008 ", " (" & mBranchTerm & " or a.branchcode <> a.transactioncode)") & "   ")
                    End If

                    ' TrnType 1 drops system-generated rows and 2 keeps only them, with a null
                    ' counted as 0. For type 2 the Replace raises the type upper bound from 25 to
                    ' 26, which works only because the "a.type<26" text is already in the builder.
                    ' Outside ATM-voucher mode, pDayEB adds its voucher-source conditions.
                    If TrnType = 1 Then
                        mTempStrMain.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                    ElseIf TrnType = 2 Then
                        mTempStrMain.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                        mTempStrMain = mTempStrMain.Replace("a.type<26", "a.type<27")
                        If Not mOnlyATMVoucher Then
                            If pDayEB = 1 Then
                                mTempStrMain.Append(" and (a.VoucherTakenFrom = 195 or a.tdbatchnumber <= dbtd.tdbatchnumber) ")
                            ElseIf pDayEB = 2 Then
                                mTempStrMain.Append(" and a.VoucherTakenFrom in (191,192 ) ")
                            End If
                        End If
                    End If

                    ' Amount, record-number (auto) and account bounds are inclusive and
                    ' concatenated as text, followed by the currency clause chosen above.
                    mTempStrMain.Append(" and a.Currencyamount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " " & mStrCurQuery & " ")
                    mTempStrMain.Append(" and a.acno between " & mSacno & " and " & mEacno)
                    ' mRepind picks the Crdr value or values. Modes 2 and the final Else, which
                    ' catches every unlisted value, add a ScrollId range only when both ends are
                    ' non-zero. They also rewrite currencyAmount to Amount; StringBuilder.Replace
                    ' is case-sensitive, so only that exact spelling changes.
                    If mRepind = 1 Then
                        mTempStrMain.Append(" and a.vouchertype <> 1038 AND A.Crdr=1 ")
                    ElseIf mRepind = 3 Then
                        mTempStrMain.Append(" AND A.Crdr=2 ")
                    ElseIf mRepind = 2 Then
                        mTempStrMain.Append(" AND A.Crdr=3 ")
                        If sScrollId <> 0 And eScrollId <> 0 Then
                            mTempStrMain.Append(" AND A.ScrollId Between " & sScrollId & " And " & eScrollId)
                        End If
                        mTempStrMain = mTempStrMain.Replace("currencyAmount", "Amount")
                    ElseIf mRepind = 4 Then
                        mTempStrMain.Append(" and a.vouchertype <> 1038 AND A.Crdr=4  ")
                    ElseIf mRepind = 6 Then
                        mTempStrMain.Append(" AND A.Crdr=5 ")
                    ElseIf mRepind = 7 Then
                        mTempStrMain.Append(" AND (A.Crdr=3 or A.Crdr=6) And a.VoucherTakenFrom not in (13,1056)")
                    ElseIf mRepind = 8 Then
                        mTempStrMain.Append(" AND (A.Crdr=1 or A.Crdr=4) And a.vouchertype not in (1038)")
                    ElseIf mRepind = 9 Then
                        mTempStrMain.Append(" AND (A.Crdr=2 or A.Crdr=5) ")
                    Else
                        mTempStrMain.Append(" AND A.Crdr=6 ")
                        If sScrollId <> 0 And eScrollId <> 0 Then
                            mTempStrMain.Append(" AND A.ScrollId Between " & sScrollId & " And " & eScrollId)
                        End If
                        mTempStrMain = mTempStrMain.Replace("currencyAmount", "Amount")
                    End If
                    ' Only rows with Status 0 (null counted as 0) and Authorised = 1 are copied.
                    mTempStrMain.Append(" AND  " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised = 1")

                    ' mSelType 0 means every transaction type; any other value pins a.type to it.
                    If mSelType <> 0 Then
                        mTempStrMain.Append(" AND A.type=" & CInt(mSelType))
                    End If

                    ' Date.MinValue stands for an open bound, so either end of the range can be
                    ' left off.
                    If mMonthly Then
                        If mSDate <> Date.MinValue Then
                            mTempStrMain.Append(" AND  A.TrnDate >= '" & GetDateStringForSQL(mSDate, False) & "' ")
                        End If
                        If mEDate <> Date.MinValue Then
                            mTempStrMain.Append(" AND  A.TrnDate <= '" & GetDateStringForSQL(mEDate, False) & "'")
                        End If
                    End If

                    ' The head-office branch code sees all branches. Any other branch filters on
                    ' BranchCode when other branches are included, or on TransactionCode when they
                    ' are not.
                    If pInclueOtherBr Then
                        If mBranchCode <> HOBRANCHCODE Then
                            mTempStrMain.Append(" and a.BranchCode = " & mBranchCode)
                        End If
                    Else
                        If mBranchCode <> HOBRANCHCODE Then
                            mTempStrMain.Append(" and a.TransactionCode = " & mBranchCode)
                        End If
                    End If
                    ' The fill must run before the detail query, because in monthly mode every
                    ' later query reads from mTempTable.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ExecuteQuery(mTempStrMain.ToString, True, 180)
                    Else
                        ExecuteQuery(mTempStrMain.ToString, False, 180)
                    End If

                End If
                mStrQuery.Length = 0
                ' SummaryDetail and ACTrn carry mDetail and mAccountwise into every row, so the
                ' report layout can read them as columns.
                mStrQuery.Append("select " & mDetail & " as SummaryDetail," & mAccountwise & " as ACTrn," & "a.trnDate,a.branchcode," & "a.acno as acn,p.basetype, a.actype as atype,p.alphacode as alpha,am.name, t.name as tname,a.tokenid,a.scrollid,")
                mStrQuery.Append("a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate, a.transactionCode, ")

                ' When departments are off, constant placeholders (0 and a blank name) keep the
                ' column set the same as when they are on.
                If DeptStatus = 1 Then
                    mStrQuery.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, ")
                Else
                    mStrQuery.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, ")
                End If
                If pDayEB = 1 Then
                    ' Operator and supervisor codes are turned into alphacodes by correlated
                    ' subqueries on users. The source is mTempTable in monthly mode and
                    ' dailytransactions otherwise.
                    mStrQuery.Append(" (select alphacode from users where code = a.operator) as optr, (select alphacode from users where code = a.supervisor) as super,a.currencyAmount as amount,a.entrynode as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode from " & IIf(mMonthly, mTempTable, mStrSelTempTable) & " a left outer join DayBeginTDBatchNumber dbtd on dbtd.trndate = a.trndate, accounts am,accounttype p,transactiontype t ")
                Else
                    mStrQuery.Append(" (select alphacode from users where code = a.operator) as optr, (select alphacode from users where code = a.supervisor) as super,a.currencyAmount as amount,a.entrynode as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode from " & IIf(mMonthly, mTempTable, mStrSelTempTable) & " a, accounts am,accounttype p,transactiontype t ")
                End If

                ' Department tables join in the old comma style; their join conditions are added
                ' later through mStrAllCurQuery.
                If DeptStatus = 1 Then
                    mStrQuery.Append(", branchdepartments BrnDept,users as U1")
                End If

                ' Joins each transaction to its account, its account type (matched on currency,
                ' ignoring case) and its transaction type.
                mStrQuery.Append(" where am.actype = p.code and  Upper(p.currencyCode) = Upper(am.currencycode) and a.actype=p.code  and  am.acno = a.acno and  am.acno = a.acno and t.code = a.type and a.type<26 and a.type>0 ")

                If Not pInclueOtherBr Then
                    If mOnlyATMVoucher Then
                        mStrQuery.Append(" and a.VoucherTakenFrom = 1008")
                    Else
                        mStrQuery.Append(" and " & mBranchTerm)
                    End If
                Else
                    mStrQuery.Append(" and " & IIf(mOnlyATMVoucher, "a.VoucherTakenFrom = 1008 ", " (" & mBranchTerm & " or a.branchcode <> a.transactioncode ) ") & " ")
                End If

                ' Same TrnType rule as the fill. Unlike the fill, the pDayEB voucher conditions
                ' are added here even in ATM-voucher mode.
                If TrnType = 1 Then
                    mStrQuery.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                ElseIf TrnType = 2 Then
                    mStrQuery.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                    mStrQuery = mStrQuery.Replace("a.type<26", "a.type<27")
                    If pDayEB = 1 Then
                        mStrQuery.Append(" and (a.VoucherTakenFrom = 195 or a.tdbatchnumber <= dbtd.tdbatchnumber) ")
                    ElseIf pDayEB = 2 Then
                        mStrQuery.Append(" and a.VoucherTakenFrom in (191,192 ) ")
                    End If
                End If

                ' mCurCrit gathers the amount, record, currency and account criteria. Both summary
                ' queries reuse it, so they cover the same rows as the detail query.
                mCurCrit = " and a.Currencyamount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " " & mStrCurQuery & " "
                mCurCrit = mCurCrit & " and a.acno between " & mSacno & " and " & mEacno

                ' With mSelType 0 the title reads " All Combine As On " followed by the working
                ' date in dd/MM/yyyy; otherwise it reads " For " and the type number.
                If mSelType = 0 Then
                    mRepSecondTitle = " All Combine "
                Else
                    mRepSecondTitle = " For " & CInt(mSelType)
                End If
                mRepSecondTitle = mRepSecondTitle & " As On " & mWorkingDate.ToString("dd/MM/yyyy")

                ' Each mode adds its Crdr filter and a heading. Modes 7, 8 and 9 set no heading,
                ' so mSubheader stays Nothing and the final title starts with " For Account
                ' Between".
                If mRepind = 1 Then
                    mCurCrit = mCurCrit & " and a.vouchertype <> 1038 AND A.Crdr=1 "
                    mSubheader = "Credit Cash " & mRepSecondTitle
                ElseIf mRepind = 3 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=2 "
                    mSubheader = "Credit Clearing " & mRepSecondTitle
                ElseIf mRepind = 2 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=3 "
                    If sScrollId <> 0 And eScrollId <> 0 Then
                        mCurCrit = mCurCrit & " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    mSubheader = "Credit Transfer " & mRepSecondTitle
                    ' Two separate rewrites are needed: the builder holds "currencyAmount" while
                    ' mCurCrit holds "Currencyamount", and both Replace calls match case exactly.
                    mStrQuery = mStrQuery.Replace("currencyAmount", "Amount")
                    mCurCrit = Replace(mCurCrit, "Currencyamount", "Amount")
                ElseIf mRepind = 4 Then
                    mCurCrit = mCurCrit & " and a.vouchertype <> 1038 AND A.Crdr=4  "
                    mSubheader = "Debit Cash " & mRepSecondTitle
                ElseIf mRepind = 6 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=5 "
                    mSubheader = "Debit Clearing " & mRepSecondTitle
                ElseIf mRepind = 7 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=3 or A.Crdr=6) And a.VoucherTakenFrom not in (13,1056)"
                ElseIf mRepind = 8 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=1 or A.Crdr=4) And a.vouchertype not in (1038)"
                ElseIf mRepind = 9 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=2 or A.Crdr=5) "
                Else
                    mCurCrit = mCurCrit & " AND A.Crdr=6 "
                    If sScrollId <> 0 And eScrollId <> 0 Then
                        mCurCrit = mCurCrit & " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    mSubheader = "Debit Transfer " & mRepSecondTitle
                    mStrQuery = mStrQuery.Replace("currencyAmount", "Amount")
                    mCurCrit = Replace(mCurCrit, "Currencyamount", "Amount")
                End If

                ' Status and authorisation rule, the same as in the fill.
                mCurCrit = mCurCrit & " AND  " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised = 1"

                ' A terminal number below the head-office code restricts entryNode. This lands in
                ' mCurCrit, so it applies to the detail query and both summaries but not to the
                ' temp fill.
                If mTerminal < HOBRANCHCODE Then
                    mCurCrit = mCurCrit & " AND A.entryNode=" & CInt(mTerminal)
                End If

                If mSelType <> 0 Then
                    mCurCrit = mCurCrit & " AND A.type=" & CInt(mSelType)
                End If

                ' In monthly mode the dates are re-applied here, though the fill already applied
                ' them; on the daily table no date filter is added.
                If mMonthly Then
                    If mSDate <> Date.MinValue Then
                        mCurCrit = mCurCrit & " AND  A.TrnDate >= '" & GetDateStringForSQL(mSDate, False) & "'"
                    End If
                    If mEDate <> Date.MinValue Then
                        mCurCrit = mCurCrit & " AND  A.TrnDate <= '" & GetDateStringForSQL(mEDate, False) & "'"
                    End If
                End If

                ' Same branch rule as the fill.
                If pInclueOtherBr Then
                    If mBranchCode <> HOBRANCHCODE Then
                        mCurCrit = mCurCrit & " and a.BranchCode = " & mBranchCode
                    End If
                Else
                    If mBranchCode <> HOBRANCHCODE Then
                        mCurCrit = mCurCrit & " and a.TransactionCode = " & mBranchCode
                    End If
                End If

                ' Departments are matched through the operator's user row. DeptSelection 1 narrows
                ' the result to the single department DeptVal.
                If DeptStatus = 1 Then
                    mStrAllCurQuery = mStrAllCurQuery & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                    If DeptSelection = 1 Then
                        mStrAllCurQuery = mStrAllCurQuery & " and BrnDept.Code =" & DeptVal & ""
                    End If
                End If

                mStrQuery.Append(mCurCrit & mStrAllCurQuery)
                ' mAccountwise 1 orders by currency, account type and account, and 2 orders by
                ' currency, branch and record number; any other value adds no ORDER BY. Oracle
                ' uses the output aliases, while SQL Server uses the source columns.
                If mAccountwise = 1 Then
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        mStrQuery.Append(" order BY currencycode,basetype,atype,transactionCode, acn")
                    Else
                        mStrQuery.Append(" order BY a.currencycode,p.basetype,a.actype,a.transactionCode, a.acno")
                    End If
                ElseIf mAccountwise = 2 Then
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        mStrQuery.Append(" order BY currencycode,transactionCode, AutoNo")
                    Else
                        mStrQuery.Append(" order BY a.currencycode,a.transactionCode, AutoNo")
                    End If
                End If

                ' For the combined modes 7–9, crdr desc goes first so each Crdr group prints
                ' together. This only has an effect when an ORDER BY exists.
                If mRepind = 7 Or mRepind = 8 Or mRepind = 9 Then
                    mStrQuery = mStrQuery.Replace("order BY", "order BY crdr desc,")
                End If
                ' The detail SQL is logged before it runs, so the text is kept even if the query
                ' fails.
                AddToLog("GetScroll", mStrQuery.ToString)
                If DBType = DataBaseTypeEnum.ORACLE Then
                    rsData = OpenDataTable(mStrQuery.ToString, "", True)
                Else
                    rsData = OpenDataTable(mStrQuery.ToString, "", False)
                End If

                ' No detail rows ends with Nothing. Finally still drops the temp table.
                If rsData.Rows.Count <= 0 Then
                    GetScroll = Nothing
                    GoTo EventExitSub
                End If

                Dim mtmpStr As String = ""

                mStrAccSummary.Length = 0

                ' Account-type summary. The sum and the count are both aliased "amount", so the
                ' loop below reads columns by position: 0 sum, 2 accountname, 3 alphacode, 4
                ' count.
                mStrAccSummary.Append("select sum(a.currencyAmount)as amount,a.actype,p.accountname,p.alphacode,count(a.currencyCode) as amount,a.currencyCode ")
                If DeptStatus = 1 Then
                    mStrAccSummary.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName ")
                Else
                    mStrAccSummary.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName ")
                End If
                If pDayEB = 1 Then
                    mStrAccSummary.Append(" from " & IIf(mMonthly, mTempTable, mStrSelTempTable) & " a left outer join DayBeginTDBatchNumber dbtd on dbtd.trndate = a.trndate , accounts am,accounttype p,transactiontype t ")
                Else
                    mStrAccSummary.Append(" from " & IIf(mMonthly, mTempTable, mStrSelTempTable) & " a, accounts am,accounttype p,transactiontype t ")
                End If
                If DeptStatus = 1 Then
                    mStrAccSummary.Append(", branchdepartments BrnDept,users as U1")
                End If

                ' In ATM-voucher mode without other branches, mCurCrit is not appended here, so
                ' this summary then filters only on voucher source, type range and the TrnType
                ' clauses.
                mStrAccSummary.Append(" where Upper(am.CurrencyCode) = Upper(P.CurrencyCode) and  am.acno = a.acno and t.code = a.type  and a.type<26 and a.type>0 And am.actype=p.code and a.actype=p.code ")
                If Not pInclueOtherBr Then
                    If mOnlyATMVoucher Then
                        mStrAccSummary.Append(" and a.VoucherTakenFrom = 1008")
                    Else
                        mStrAccSummary.Append(" and " & mBranchTerm & mCurCrit)
                    End If
                Else
                    mStrAccSummary.Append(" and  " & IIf(mOnlyATMVoucher, " a.VoucherTakenFrom = 1008 ", " (" & mBranchTerm & "  or a.branchcode <> a.transactioncode ) ") & "  " & mCurCrit)
                End If

                If TrnType = 1 Then
                    mStrAccSummary.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0)<>1 ")
                ElseIf TrnType = 2 Then
                    mStrAccSummary.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                    mStrAccSummary = mStrAccSummary.Replace("a.type<26", "a.type<27")
                    If pDayEB = 1 Then
                        mStrAccSummary.Append(" and (a.VoucherTakenFrom = 195 or a.tdbatchnumber <= dbtd.tdbatchnumber) ")
                    ElseIf pDayEB = 2 Then
                        mStrAccSummary.Append(" and a.VoucherTakenFrom in (191,192 ) ")
                    End If
                End If

                If DeptStatus = 1 Then
                    mStrAccSummary.Append(" and userdeptcode=BrnDept.Code  and U1.code = a.operator")
                    If DeptSelection = 1 Then
                        mStrAccSummary.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If

                ' When departments are on, grouping includes the department code and description,
                ' giving one line per department, account type and currency.
                If DeptStatus = 1 Then
                    mStrAccSummary.Append(" group by BrnDept.code,BrnDept.descr,a.actype,p.alphacode,p.accountname,a.currencyCode ")
                Else
                    mStrAccSummary.Append(" group by a.actype,p.alphacode,p.accountname,a.currencyCode ")
                End If
                mStrAccSummary.Append(" " & mGroupBy)

                If mGroupBy <> "" Then
                    mStrAccSummary.Append(" group by a.actype,p.alphacode,p.accountname,a.currencyCode  ")
                End If
                ' The ordering follows the same Oracle-alias versus SQL-Server-column split as the
                ' detail query.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    mStrAccSummary.Append(" order by currencycode,actype ")
                Else
                    mStrAccSummary.Append(" order by a.currencycode,a.actype ")
                End If


                ' This runs before the first summary is opened, so its currencyAmount→Amount
                ' rewrite for modes 2 and the default takes effect on that query. The Crdr text
                ' added to mCurCrit reaches only the second summary, where it repeats conditions
                ' already present and does not change the rows.
                If mRepind = 1 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=1 "
                ElseIf mRepind = 3 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=2 "
                ElseIf mRepind = 2 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=3 "
                    If sScrollId <> 0 And eScrollId <> 0 Then
                        mCurCrit = mCurCrit & " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    mStrAccSummary = mStrAccSummary.Replace("currencyAmount", "Amount")
                ElseIf mRepind = 4 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=4 "
                ElseIf mRepind = 6 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=5 "
                ElseIf mRepind = 7 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=3 or A.Crdr=6) And a.VoucherTakenFrom not in (13,1056)"
                ElseIf mRepind = 8 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=1 or A.Crdr=4) "
                ElseIf mRepind = 9 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=2 or A.Crdr=5) "
                Else
                    mCurCrit = mCurCrit & " AND A.Crdr=6 "
                    If sScrollId <> 0 And eScrollId <> 0 Then
                        mCurCrit = mCurCrit & " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    mStrAccSummary = mStrAccSummary.Replace("currencyAmount", "Amount")
                End If

                If DBType = DataBaseTypeEnum.ORACLE Then
                    rsData2 = OpenDataTable(mStrAccSummary.ToString, "", True)
                Else
                    rsData2 = OpenDataTable(mStrAccSummary.ToString, "", False)
                End If

                AddToLog("GetScroll-Summ", mStrAccSummary.ToString)
                ' The account subreport receives the raw summary rows; the formula field below
                ' receives the same data as text.
                rptScroll.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(rsData2)
                Dim strAccsummary As String
                Dim strRec_summay As String
                If rsData2.Rows.Count <> 0 Then
                    For Each rw As DataRow In rsData2.Rows
                        ' Fixed-width line: alphacode padded or cut to 5, a space, then the name
                        ' in 30. Currency follows, with the count right-aligned in 10 and the sum
                        ' in 20 with 2 decimals. For example, "SB", "Savings", "INR", 12 and
                        ' 4500.5 give "SB    Savings" padded to 36 characters, then "INR", then 8
                        ' spaces and "12", then a space, 13 spaces and "4500.50".
                        strAccsummary = Left(rw.Item(3) + Space(5), 5) & " " & Left(rw.Item(2) + Space(30), 30)
                        strRec_summay = rw.Item("currencycode") & Microsoft.VisualBasic.Right(Space(10) & VB6.Format(rw.Item(4), "0"), 10) & " " & Microsoft.VisualBasic.Right(Space(20) & VB6.Format(rw.Item(0), "0.00"), 20)
                        mtmpStr = mtmpStr & strAccsummary & strRec_summay & vbNewLine
                    Next
                    ' Apostrophes become backticks before the text is set as a formula, which
                    ' keeps quote characters out of the formula text.
                    mtmpStr = Replace(mtmpStr, "'", "`")
                    rptScroll.m_Report.DataDefinition.FormulaFields("strA/cSummary").Text = getlinebreak(mtmpStr)
                Else
                    ' An empty summary sets the formula to an empty string instead of leaving
                    ' earlier text in place.
                    rptScroll.m_Report.DataDefinition.FormulaFields("strA/cSummary").Text = ""
                End If

                mStrAccSummary.Length = 0

                ' Transaction-type summary, read by position: 0 sum, 1 t.name, 2 count.
                mStrAccSummary.Append("select sum(a.currencyAmount)as amount,t.name,count(a.currencyAmount)as amount,a.currencyCode ")

                If DeptStatus = 1 Then
                    mStrAccSummary.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName ")
                Else
                    mStrAccSummary.Append(" ," & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName ")
                End If
                If pDayEB = 1 Then
                    mStrAccSummary.Append(" from " & IIf(mMonthly, mTempTable, mStrSelTempTable) & " a left outer join DayBeginTDBatchNumber dbtd on dbtd.trndate = a.trndate , accounts am,accounttype p,transactiontype t ")
                Else
                    mStrAccSummary.Append(" from " & IIf(mMonthly, mTempTable, mStrSelTempTable) & " a, accounts am,accounttype p,transactiontype t ")
                End If
                If DeptStatus = 1 Then
                    mStrAccSummary.Append(", branchdepartments BrnDept,users as U1")
                End If

                mStrAccSummary.Append(" where am.actype = p.code and Upper(am.CurrencyCode) = Upper(P.CurrencyCode) and  am.acno = a.acno and t.code = a.type and a.type<26 and a.type>0 and am.actype=p.code and a.actype=p.code ")
                If Not pInclueOtherBr Then
                    If mOnlyATMVoucher Then
                        mStrAccSummary.Append(" and a.VoucherTakenFrom = 1008")
                    Else
                        ' In this query mCurCrit also carries the Crdr text added just above; it
                        ' repeats conditions already in it, so the rows don't change.
                        mStrAccSummary.Append(" and " & mBranchTerm & mCurCrit)
                    End If
                Else
                    mStrAccSummary.Append("  and  " & IIf(mOnlyATMVoucher, " a.VoucherTakenFrom = 1008 ", "(" & mBranchTerm & " or a.branchcode <> a.transactioncode ) ") & "  " & mCurCrit)
                End If

                If TrnType = 1 Then
                    mStrAccSummary.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) <>1 ")
                ElseIf TrnType = 2 Then
                    mStrAccSummary.Append(" and  " & GetIsNullForSQL() & "(a.SystemGenerated,0) =1 ")
                    mStrAccSummary = mStrAccSummary.Replace("a.type<26", "a.type<27")
                    ' As in the temp fill, the pDayEB voucher conditions are skipped in
                    ' ATM-voucher mode.
                    If Not mOnlyATMVoucher Then
                        If pDayEB = 1 Then
                            mStrAccSummary.Append(" and (a.VoucherTakenFrom = 195 or a.tdbatchnumber <= dbtd.tdbatchnumber ) ")
                        ElseIf pDayEB = 2 Then
                            mStrAccSummary.Append(" and a.VoucherTakenFrom in (191,192 ) ")
                        End If
                    End If
                End If

                If DeptStatus = 1 Then
                    mStrAccSummary.Append(" and userdeptcode=BrnDept.Code  and U1.code = a.operator")
                    If DeptSelection = 1 Then
                        mStrAccSummary.Append(" and BrnDept.Code =" & DeptVal & "")
                    End If
                End If

                ' Grouping is by transaction-type name and currency, plus the department columns
                ' when enabled.
                If DeptStatus = 1 Then
                    mStrAccSummary.Append(" group by BrnDept.code,BrnDept.descr,t.name,a.currencyCode ")
                Else
                    mStrAccSummary.Append(" group by t.name,a.currencyCode ")
                End If
                mStrAccSummary.Append(" " & mGroupBy)
                If mGroupBy <> "" Then
                    mStrAccSummary.Append(" group by t.name,a.currencyCode ")
                End If
                If DBType = DataBaseTypeEnum.ORACLE Then
                    mStrAccSummary.Append(" order by currencycode ")
                Else
                    mStrAccSummary.Append(" order by a.currencycode ")
                End If


                strAccsummary = ""
                strRec_summay = ""
                mtmpStr = ""

                ' This block runs before the second summary is opened, so its
                ' currencyAmount→Amount rewrite applies to that query. The Crdr text added to
                ' mCurCrit is not read by any later step.
                If mRepind = 1 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=1 "
                ElseIf mRepind = 3 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=2 "
                ElseIf mRepind = 2 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=3 "
                    If sScrollId <> 0 And eScrollId <> 0 Then
                        mCurCrit = mCurCrit & " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    mStrAccSummary = mStrAccSummary.Replace("currencyAmount", "Amount")
                ElseIf mRepind = 4 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=4 "
                ElseIf mRepind = 6 Then
                    mCurCrit = mCurCrit & " AND A.Crdr=5 "
                ElseIf mRepind = 7 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=3 or A.Crdr=6) And a.VoucherTakenFrom not in (13,1056)"
                ElseIf mRepind = 8 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=1 or A.Crdr=4) "
                ElseIf mRepind = 9 Then
                    mCurCrit = mCurCrit & " AND (A.Crdr=2 or A.Crdr=5) "
                Else
                    mCurCrit = mCurCrit & " AND A.Crdr=6 "
                    If sScrollId <> 0 And eScrollId <> 0 Then
                        mCurCrit = mCurCrit & " AND A.ScrollId Between " & sScrollId & " And " & eScrollId
                    End If
                    mStrAccSummary = mStrAccSummary.Replace("currencyAmount", "Amount")
                End If

                AddToLog("GetScroll-Summm", mStrAccSummary.ToString)

                rsData2 = OpenDataTable(mStrAccSummary.ToString, "", True)

                ' The transaction subreport gets the raw rows; the formula field gets the
                ' fixed-width text.
                rptScroll.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(rsData2)

                If rsData2.Rows.Count <> 0 Then
                    For Each rw As DataRow In rsData2.Rows
                        ' The name is padded or cut to 15, followed by currency, the count
                        ' right-aligned in 5 and the sum in 15 with 2 decimals.
                        strAccsummary = Left(rw.Item(1) + Space(15), 15)
                        strRec_summay = rw.Item("currencycode") & Microsoft.VisualBasic.Right(Space(5) & VB6.Format(rw.Item(2), "0"), 5) & " " & Microsoft.VisualBasic.Right(Space(15) & VB6.Format(rw.Item(0), "0.00"), 15)
                        mtmpStr = mtmpStr & strAccsummary & strRec_summay & vbNewLine
                    Next
                    mtmpStr = Replace(mtmpStr, "'", "`")
                    rptScroll.m_Report.DataDefinition.FormulaFields("strTrnSummary").Text = getlinebreak(mtmpStr)
                Else
                    rptScroll.m_Report.DataDefinition.FormulaFields("strTrnSummary").Text = ""
                End If

                ' The title adds the account range, the date range (monthly only) and the
                ' terminal. mTerminal equal to the head-office code reads "For All Terminals". For
                ' example, mode 1 with mSelType 0 starts "Credit Cash  All Combine As On ", then
                ' the working date.
                mSubheader = mSubheader & " For Account Between " & mSacno & " And " & mEacno
                If mMonthly Then
                    mSubheader = mSubheader & " And Date From : " & GetDateStringForSQL(mSDate, False) & " To : " & GetDateStringForSQL(mEDate, False)
                End If
                If mTerminal = HOBRANCHCODE Then
                    mSubheader = mSubheader & ", For All Terminals"
                Else
                    mSubheader = mSubheader & ", For Terminal No: " & CInt(mTerminal)
                End If
                ' Failures while setting header text objects are swallowed, so a layout that lacks
                ' one of these named objects still returns the report.
                Try

                    CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                    CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSubheader & ", Taken As on " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The column heading Text9 reads "Token Id" for modes 4 and 8 and "Scroll Id"
                    ' for every other mode.
                    If Not (mRepind = 4 Or mRepind = 8) Then
                        CType(rptScroll.m_Report.ReportDefinition.Areas(2).Sections(0).ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scroll Id"
                    Else
                        CType(rptScroll.m_Report.ReportDefinition.Areas(2).Sections(0).ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Token Id"
                    End If


                    ' For mDetail other than 1 the same three header objects are set again with
                    ' the values already assigned above.
                    If mDetail <> 1 Then
                        CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSubheader & ", Taken As on " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(rptScroll.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Userid & "/" & TerminalId

                    Else
                        Try

                        Catch ex As Exception
                        End Try
                    End If
                Catch ex As Exception
                End Try
                ' The main data source is bound last, after the subreports and formulas, and only
                ' then is the report marked as having data and returned.
                rptScroll.m_Report.Database.Tables(0).SetDataSource(rsData)
                blndata = True
                GetScroll = rptScroll.m_Report
            End If
        Catch ex As Exception
            ' The error is rethrown through LANVOVEXError. The Finally block still drops the temporary
            ' table and releases both DataTables.
            Throw LANVOVEXError(ex, "GetScroll", g_modName, True)
        Finally
            ' A temp table is named only in monthly mode. This drop runs on success, on the early
            ' exits and on errors, so no table is left behind.
            If Trim(mTempTable) <> "" Then DropTableExist(mTempTable, True)
            rptScroll = Nothing
            ' Both DataTables are cleared and disposed whether the method returned a report,
            ' returned Nothing or threw.
            If Not IsNothing(rsData) Then
                rsData.Clear()
                rsData.Dispose()
                rsData = Nothing
            End If
            If Not IsNothing(rsData2) Then
                rsData2.Clear()
                rsData2.Dispose()
                rsData2 = Nothing
            End If
        End Try
' Target of both early exits: the stored-procedure hand-off and the empty detail result.
EventExitSub:
    End Function
End Class
