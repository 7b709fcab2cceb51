' Selects the accounts due for interest application, records the applied interest for each account
' and apply date, and computes TDS on savings interest. It also updates loan silent-interest dues
' and creates and fills a work table for savings interest products. Query shape and filters depend
' on the bank nature from getBankNature and on DBType, and every SQL fragment uses GetIsNullForSQL
' for null handling. CreateSbIntTempTable must run before CalNewSavingInt, which inserts into that
' table without a column list and relies on the column order set there. Each method wraps any
' exception with LANVOVEXError and gModuleName and rethrows it.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dIntCalc
    Inherits DataCommon


    ''' <summary>
    ''' Builds one of three queries. When blnCallFromDayBeginForLoanInt is False and blnIsForLoanAc
    ''' is True, it joins accounttype and loandetails. When both flags are False, it uses accounts
    ''' and accountmaster only. When blnCallFromDayBeginForLoanInt is True, it joins
    ''' loanrepaymentsschedule for instalments falling on pWorkingDate. All three keep only accounts
    ''' with a non-zero interest amount and add optional branch, type, range and currency filters.
    ''' </summary>
    Public Function gDataTableForAcMstIntAppl(ByVal pFromAcno As Double,
                    ByVal pToAcno As Double, ByVal pBrCode As Integer, ByVal pAcType As Short, ByVal pCurrencyCode As String,
                    Optional ByVal blnCallFromDayBeginForLoanInt As Boolean = False, Optional ByVal pWorkingDate As Date = #12:00:00 AM#, Optional ByVal blnIsForLoanAc As Boolean = False, Optional ByVal blnFromIntAppyDtCenter As Boolean = True) As DataTable

        Dim strSQl As New System.Text.StringBuilder
        Dim strSqlTransactions As New System.Text.StringBuilder
        Dim nBankNature As EnumClass.BankNatureEnum
        Try
            ' The bank nature is read once and drives both the extra turnover columns and the
            ' branch-filter exception below.
            nBankNature = getBankNature()
            If nBankNature = BankNatureEnum.Bahrain Then
                ' This clause goes into both turnover subqueries, so account-closing vouchers are
                ' left out of Bahrain turnover sums. For other bank natures the builder stays
                ' empty and is never used.
                strSqlTransactions.Append(" and VoucherType<>" & VoucherTypesEnum.AccountClosing)
            End If
            If blnCallFromDayBeginForLoanInt = False Then
                If blnIsForLoanAc = True Then
                    ' The null service-charge account number comes back as 0. The day-begin shape
                    ' further down does not select drservicechgacno at all.
                    strSQl.Append("select a.branchcode,a.acno,a.name,a.basetype,a.currencycode,am.interestinddr,am.drinterestappldate, am.drinterest," & _
                   "am.interestindcr,am.crinterestappldate,am.crinterest,am.penalinterest, am.agclginterestappldate,am.agclginterest," & _
                   "am.accumulatedint,am.intcalcstdate,am.taxondrint, am.interestindpenal,am.interestindfldsiq,am.fldsiqinterest,am.interestind7," & _
                   "am.taxoncrint, am.intfromdate,am.inttodate,am.npacode,am.npadate,am.npa,am.npainterest,am.PenalOnNPA,am.PenalInterestInd7," & _
                   GetIsNullForSQL() & "(am.drservicechgacno,0) as drservicechgacno," & vbCrLf)
                    If nBankNature = BankNatureEnum.Bahrain Then
                        ' Each turnover is the stored accountmaster figure plus today's
                        ' authorised, status-0 dailytransactions for the account, limited to type
                        ' below 26 and acno below 9999000000000. Rows with crdr > 3 feed
                        ' DrTurnOver and rows with crdr < 4 feed CrTurnOver. Wrapping the subquery
                        ' in the null helper turns "no rows" into 0. For example, a stored
                        ' DrTurnOver of null plus a sum of 500 gives 500. The trailing comma lets
                        ' silentinterest follow.
                        strSQl.Append("(" & GetIsNullForSQL() & "(am.DrTurnOver,0)+" & GetIsNullForSQL() & "((Select sum(amount) from dailytransactions where " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(authorised,0)=1 and type is not null and type < 26  and acno < 9999000000000 and crdr > 3 and acno=am.acno " & strSqlTransactions.ToString() & " ),0)) DrTurnOver,(" & GetIsNullForSQL() & "(am.CrTurnOver,0)+" & GetIsNullForSQL() & "((Select sum(amount) from dailytransactions where " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(authorised,0)=1 and type is not null and type < 26  and acno < 9999000000000 and crdr < 4 and acno=am.acno " & strSqlTransactions.ToString() & " ),0)) CrTurnOver,")
                    End If
                    ' Comma joins act as inner joins. loandetails must match on both acno and
                    ' branchcode, and accounttype must match on code and currency. A null account
                    ' status counts as 0 and is kept, while status 9 is excluded.
                    strSQl.Append("am.silentinterest " & _
                    " from accounts a,accountmaster am ,accounttype t,loandetails l " & _
                    " where a.acno = am.acno and " & GetIsNullForSQL() & "(a.status,0)<>9  and " & _
                    "a.actype = t.code and a.currencycode = t.currencycode and a.acno =l.acno and a.branchcode =l.branchcode  ")

                    ' An account is kept if any one of the five interest fields is non-zero. Null
                    ' is treated the same as zero.
                    strSQl.Append(" and ((am.crinterest is not null and am.crinterest <> 0)  or " & _
                    "(am.drinterest is not null and am.drinterest <> 0)  or  (am.penalinterest is not null and " & _
                    "am.penalinterest <> 0)  or  (am.agclginterest is not null and am.agclginterest <> 0)  or  " & _
                    "(am.interestInd7 is not null and am.interestInd7 <> 0))")
                    ' With blnFromIntAppyDtCenter (the default True), any positive pBrCode narrows
                    ' the query to that branch. Otherwise, Dewa and Pakistan ignore pBrCode and
                    ' return every branch. A pBrCode of 0 or below never filters.
                    If blnFromIntAppyDtCenter Then
                        If pBrCode > 0 Then
                            strSQl.Append(" and a.branchcode = " & pBrCode)
                        End If
                    Else
                        If pBrCode > 0 And nBankNature <> BankNatureEnum.Dewa And nBankNature <> BankNatureEnum.Pakistan Then
                            strSQl.Append(" and a.branchcode = " & pBrCode)
                        End If
                    End If

                    If (pAcType > 0) Then
                        strSQl.Append(" and a.actype=" & CStr(pAcType))
                    End If
                    ' The range applies only when both bounds are positive. For example,
                    ' pFromAcno=100 with pToAcno=0 adds no range at all. Bounds are inclusive
                    ' through BETWEEN.
                    If (pFromAcno > 0 And pToAcno > 0) Then
                        strSQl.Append(" and a.acno between " & pFromAcno & " and " & pToAcno)
                    End If
                    If pCurrencyCode <> "" Then
                        ' The comparison is case-insensitive because both sides are uppercased.
                        ' Apostrophes are doubled so they stay inside the literal. An empty or
                        ' Nothing code adds no filter, since Nothing equals "" in a VB string
                        ' comparison.
                        strSQl.Append(" and upper(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")

                    End If
                    ' Types with intonemibasis 0 or null are always taken. Intonemibasis 1 is
                    ' taken only for loans whose installmenttype is 1, and any other intonemibasis
                    ' value drops the account.
                    strSQl.Append(" and (" & GetIsNullForSQL() & "(t.intonemibasis,0)=0 or (" & GetIsNullForSQL() & "(t.intonemibasis,0)= 1 and l.installmenttype = 1)) ")
                    ' An interestinddr of 9 excludes the account. Null counts as 0 and is kept.
                    strSQl.Append(" and " & GetIsNullForSQL() & "(am.interestinddr,0) <> 9 ")
                    ' Rows come back in ascending account number so callers can process accounts
                    ' in a stable order.
                    strSQl.Append(" order by a.acno")
                Else
                    ' The non-loan shape has no accounttype or loandetails join, so the
                    ' intonemibasis rule does not apply here.
                    strSQl.Append("select a.branchcode,a.acno,a.name,a.basetype,a.currencycode,am.interestinddr,am.drinterestappldate, am.drinterest," & _
                               "am.interestindcr,am.crinterestappldate,am.crinterest,am.penalinterest, am.agclginterestappldate,am.agclginterest," & _
                               "am.accumulatedint,am.intcalcstdate,am.taxondrint, am.interestindpenal,am.interestindfldsiq,am.fldsiqinterest,am.interestind7," & _
                               "am.taxoncrint, am.intfromdate,am.inttodate,am.npacode,am.npadate,am.npa,am.npainterest,am.PenalOnNPA,am.PenalInterestInd7," & _
                               GetIsNullForSQL() & "(am.drservicechgacno,0) as drservicechgacno," & vbCrLf)
                    If nBankNature = BankNatureEnum.Bahrain Then
                        strSQl.Append("(" & GetIsNullForSQL() & "(am.DrTurnOver,0)+" & GetIsNullForSQL() & "((Select sum(amount) from dailytransactions where " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(authorised,0)=1 and type is not null and type < 26  and acno < 9999000000000 and crdr > 3 and acno=am.acno " & strSqlTransactions.ToString() & " ),0)) DrTurnOver,(" & GetIsNullForSQL() & "(am.CrTurnOver,0)+" & GetIsNullForSQL() & "((Select sum(amount) from dailytransactions where " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(authorised,0)=1 and type is not null and type < 26  and acno < 9999000000000 and crdr < 4 and acno=am.acno " & strSqlTransactions.ToString() & " ),0)) CrTurnOver,")
                    End If
                    strSQl.Append("am.silentinterest " & _
                    " from accounts a,accountmaster am " & _
                    " where a.acno = am.acno and " & GetIsNullForSQL() & "(a.status,0)<>9 ")

                    strSQl.Append(" and ((am.crinterest is not null and am.crinterest <> 0)  or " & _
                    "(am.drinterest is not null and am.drinterest <> 0)  or  (am.penalinterest is not null and " & _
                    "am.penalinterest <> 0)  or  (am.agclginterest is not null and am.agclginterest <> 0)  or " & _
                    " (am.interestInd7 is not null and am.interestInd7 <> 0))")
                    If blnFromIntAppyDtCenter Then
                        If pBrCode > 0 Then
                            strSQl.Append(" and a.branchcode = " & pBrCode)
                        End If
                    Else
                        If pBrCode > 0 And nBankNature <> BankNatureEnum.Dewa And nBankNature <> BankNatureEnum.Pakistan Then
                            strSQl.Append(" and a.branchcode = " & pBrCode)
                        End If
                    End If

                    If (pAcType > 0) Then
                        strSQl.Append(" and a.actype=" & CStr(pAcType))
                    End If
                    If (pFromAcno > 0 And pToAcno > 0) Then
                        strSQl.Append(" and a.acno between " & pFromAcno & " and " & pToAcno)
                    End If
                    If pCurrencyCode <> "" Then
                        strSQl.Append(" and upper(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
                    End If
                    strSQl.Append(" and " & GetIsNullForSQL() & "(am.interestinddr,0) <> 9 ")
                    strSQl.Append(" order by a.acno")
                End If
            Else
                ' The select list matches the other shapes except that drservicechgacno is
                ' missing.
                strSQl.Append("select a.branchcode,a.acno,a.name,a.basetype,a.currencycode,am.interestinddr,am.drinterestappldate, am.drinterest," & _
                    "am.interestindcr,am.crinterestappldate,am.crinterest,am.penalinterest, am.agclginterestappldate,am.agclginterest," & _
                    "am.accumulatedint,am.intcalcstdate,am.taxondrint, am.interestindpenal,am.interestindfldsiq,am.fldsiqinterest,am.interestind7," & _
                    "am.taxoncrint, am.intfromdate,am.inttodate,am.npacode,am.npadate,am.npa,am.npainterest,  am.PenalOnNPA,am.PenalInterestInd7,")
                If nBankNature = BankNatureEnum.Bahrain Then
                    strSQl.Append("(" & GetIsNullForSQL() & "(am.DrTurnOver,0)+" & GetIsNullForSQL() & "((Select sum(amount) from dailytransactions where " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(authorised,0)=1 and type is not null and type < 26  and acno < 9999000000000 and crdr > 3 and acno=am.acno " & strSqlTransactions.ToString() & " ),0)) DrTurnOver,(" & GetIsNullForSQL() & "(am.CrTurnOver,0)+" & GetIsNullForSQL() & "((Select sum(amount) from dailytransactions where " & GetIsNullForSQL() & "(status,0) = 0 and " & GetIsNullForSQL() & "(authorised,0)=1 and type is not null and type < 26  and acno < 9999000000000 and crdr < 4 and acno=am.acno " & strSqlTransactions.ToString() & " ),0)) CrTurnOver,")
                End If
                ' Only accounts with a repayment schedule row dated exactly pWorkingDate are
                ' returned, with the date formatted through SQLDATEFORMAT and usCulture. The
                ' default pWorkingDate is the VB zero date, which matches no real instalment.
                strSQl.Append("am.silentinterest " & _
                " from accounts a,accountmaster am ,loanrepaymentsschedule ls  where a.acno = am.acno  and  a.acno =ls.acno and am.acno =ls.acno " & _
                " and  ls.instalmentdate ='" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "'" & _
                " and " & GetIsNullForSQL() & "(a.status,0)<>9 ")
                strSQl.Append(" and ((am.crinterest is not null and am.crinterest <> 0)  or " & _
                "(am.drinterest is not null and am.drinterest <> 0)  or  (am.penalinterest is not null and " & _
                "am.penalinterest <> 0)  or  (am.agclginterest is not null and am.agclginterest <> 0)  or  (am.interestInd7 is not null and am.interestInd7 <> 0)) ")

                ' In the day-begin shape, a positive branch code always filters, whatever the bank
                ' nature.
                If pBrCode > 0 Then
                    strSQl.Append(" and a.branchcode = " & pBrCode)
                End If
                If (pAcType > 0) Then
                    strSQl.Append(" and a.actype=" & CStr(pAcType))
                End If
                If (pFromAcno > 0 And pToAcno > 0) Then
                    strSQl.Append(" and a.acno between " & pFromAcno & " and " & pToAcno)
                End If
                If pCurrencyCode <> "" Then
                    strSQl.Append(" and upper(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
                End If
                strSQl.Append(" and " & GetIsNullForSQL() & "(am.interestinddr,0) <> 9 ")
                strSQl.Append(" order by a.acno")
            End If
            gDataTableForAcMstIntAppl = OpenDataTable(strSQl.ToString, "AccountMaster", True)

        Catch Ex As Exception
            ' The exception is wrapped and rethrown, so the caller gets either the full table or
            ' an exception.
            Throw LANVOVEXError(Ex, "gDataTableForAcMstIntAppl", gModuleName, True)

        Finally
            ' The builders are cleared in Finally, which runs on both success and failure.
            strSQl.Length = 0
            strSQl = Nothing
            strSqlTransactions.Length = 0
            strSqlTransactions = Nothing

        End Try
    End Function

    ''' <summary>
    ''' A fixed-shape version of the non-loan query. It has no bank-nature logic, no turnover or
    ''' drservicechgacno columns, and no flags, and a positive pBrCode always filters. The other
    ''' filters and the ordering follow the same rules as gDataTableForAcMstIntAppl.
    ''' </summary>
    Public Function gDataTableForAcMstIntApplForLoan(ByVal pFromAcno As Double,
                    ByVal pToAcno As Double, ByVal pBrCode As Integer, ByVal pAcType As Short, ByVal pCurrencyCode As String) As DataTable
        Dim strSQl As String
        Try
            strSQl = "select a.branchcode,a.acno,a.name,a.basetype,a.currencycode,am.interestinddr,am.drinterestappldate, am.drinterest," & _
                    "am.interestindcr,am.crinterestappldate,am.crinterest,am.penalinterest, am.agclginterestappldate,am.agclginterest," & _
                    "am.accumulatedint,am.intcalcstdate,am.taxondrint, am.interestindpenal,am.interestindfldsiq,am.fldsiqinterest,am.interestind7," & _
                    "am.taxoncrint, am.intfromdate,am.inttodate,am.npacode,am.npadate,am.npa,am.npainterest,am.PenalOnNPA,am.PenalInterestInd7," & _
                    "am.silentinterest" & _
                    " from accounts a,accountmaster am " & _
                    " where a.acno = am.acno and " & GetIsNullForSQL() & "(a.status,0)<>9 "

            strSQl = strSQl & " and ((am.crinterest is not null and am.crinterest <> 0)  or " & _
            "(am.drinterest is not null and am.drinterest <> 0)  or  (am.penalinterest is not null and " & _
            "am.penalinterest <> 0)  or  (am.agclginterest is not null and am.agclginterest <> 0)  or  " & _
            "(am.interestInd7 is not null and am.interestInd7 <> 0))"
            If pBrCode > 0 Then
                strSQl = strSQl & " and a.branchcode = " & pBrCode
            End If
            If (pAcType > 0) Then
                strSQl = strSQl & " and a.actype=" & CStr(pAcType)
            End If
            If (pFromAcno > 0 And pToAcno > 0) Then
                strSQl = strSQl & " and a.acno between " & pFromAcno & " and " & pToAcno
            End If
            If pCurrencyCode <> "" Then
                strSQl = strSQl & " and upper(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If
            strSQl = strSQl & " and " & GetIsNullForSQL() & "(am.interestinddr,0) <> 9 "
            strSQl = strSQl & " order by a.acno"

            gDataTableForAcMstIntApplForLoan = OpenDataTable(strSQl, "AccountMaster", True)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "gDataTableForAcMstIntAppl", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Writes one intapplieddetails row per account and apply date by deleting any existing row for
    ''' that acno and intapplydate before inserting. Re-running for the same pair replaces the row
    ''' rather than duplicating it. The delete matches on acno only, not branchcode. Returns True or
    ''' throws.
    ''' </summary>
    Public Function InsertIntApplDtl_FromIntApply(ByVal pAcno As Double, ByVal pBrCode As Integer,
                               ByVal pIntApplyDate As Date, ByVal pIntFromDate As Date,
                               ByVal pToDate As Date, ByVal pCrIntAmt As Decimal, ByVal pDrIntAmt As Decimal,
                               ByVal pPenalIntAmt As Decimal, ByVal pAgClgAmt As Decimal, ByVal pFLDSIQInt As Decimal,
                               ByVal pIntAccumAmt As Decimal, ByVal pIntInd7 As Decimal, ByVal pDrIntInd As Short,
                               ByVal pCrIntInd As Short, ByVal pPnlIntInd As Short, ByVal pTaxOnDrInt As Decimal,
                               ByVal pTaxOnCrInt As Decimal) As Boolean
        Dim strSQL As String
        Dim dtIntFromDate As Date
        Try
            ' An unset from-date (the VB zero date) falls back to the apply date. For example,
            ' pIntFromDate=#12:00:00 AM# with apply date 31-Mar stores 31-Mar as intfromdate.
            If pIntFromDate = #12:00:00 AM# Then
                dtIntFromDate = pIntApplyDate
            Else
                dtIntFromDate = pIntFromDate
            End If
            strSQL = "delete from intapplieddetails where acno=" & pAcno & " and intapplydate='" & pIntApplyDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            ExecuteQuery(strSQL, True, 180)
            strSQL = "Insert into intapplieddetails(acno,branchcode,intfromdate,inttodate,intapplydate,crinterest,drinterest,penalinterest,fldsiqinterest,accuminterest,ind7interest,crinterestind,drinterestind,penalinterestind,agclginterest,taxoncrint,taxondrint)"
            ' Values must follow the column list exactly. The three indicators come in cr, dr,
            ' penal order, and pAgClgAmt sits after penalinterestind, matching agclginterest.
            ' Decimal amounts are written as plain numeric literals.
            strSQL = strSQL & " values(" & pAcno & "," & pBrCode & _
                "" & ",'" & dtIntFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "','" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                "','" & pIntApplyDate.ToString(SQLDATEFORMAT(False), usCulture) & "'," & pCrIntAmt & "," & pDrIntAmt & _
                "," & pPenalIntAmt & "," & pFLDSIQInt & "," & pIntAccumAmt & "," & _
                pIntInd7 & "," & pCrIntInd & "," & pDrIntInd & "," & _
                pPnlIntInd & "," & pAgClgAmt & "," & pTaxOnCrInt & _
                "," & pTaxOnDrInt & ")"
            ExecuteQuery(strSQL, True, 180)
            InsertIntApplDtl_FromIntApply = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntApplDtl_FromIntApply", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Returns TDS on savings interest. The customer must have tds=1 and a positive
    ''' sbtaxratepattern. The pattern's rate is then looked up as of pWorkingDate, and ITaxRate
    ''' percent of pIntAmt is charged only when pIntAmt is strictly above Limit. Each failure path
    ''' returns 0 with pOutSglTDSRate=0 and a message in pOutMsg. On success pOutMsg is left as
    ''' passed in.
    ''' </summary>
    Public Function CalculateTDSForSB(ByVal pWorkingDate As Date, ByVal pIntCalDays As Integer, ByVal pIntAmt As Decimal,
                                        ByVal pAcno As Double, ByVal pCustomerNo As Double, ByRef pOutSglTDSRate As Decimal, ByRef pOutMsg As String) As Decimal
        Dim strSql As String
        Dim dblLimit As Double
        Dim decTdsTaxamt As Decimal
        Dim dtTDSPattern As DataTable
        Dim dtTaxPattern As DataTable
        Dim intTDSTFKy As Integer
        Dim obj As dITAXPattern
        Try
            strSql = "select sbtaxratepattern from customer" & _
                " where code=" & pCustomerNo & " and " & GetIsNullForSQL() & "(tds,0)=1 and " & _
                GetIsNullForSQL() & "(sbtaxratepattern,0)>0"


            dtTDSPattern = OpenDataTable(strSql, "TDSSB", True)

            If (dtTDSPattern Is Nothing) OrElse (dtTDSPattern.Rows.Count = 0) Then
                pOutMsg = "TDS is not applicable for the given customer"
                pOutSglTDSRate = 0
                Return 0
            Else
                ' The key goes through CInt and then CShort, so a pattern above 32767 overflows.
                ' That error is wrapped and rethrown like any other.
                intTDSTFKy = CInt(dtTDSPattern.Rows(0)("sbtaxratepattern"))

                obj = New dITAXPattern()

                dtTaxPattern = obj.GetRecordByDateCondition(CShort(intTDSTFKy), pWorkingDate)

                If dtTaxPattern Is Nothing OrElse dtTaxPattern.Rows.Count = 0 Then
                    pOutMsg = "Tax Rate Pattern not found"
                    pOutSglTDSRate = 0
                    Return 0
                End If

                ' A null rate and a zero rate both return 0 with the same "Tax Rate is not set"
                ' message.
                If IsDBNull(dtTaxPattern.Rows(0)("ITaxRate")) Then
                    pOutMsg = "Tax Rate is not set"
                    pOutSglTDSRate = 0
                    Return 0
                End If

                ' Option Strict Off allows this late-bound comparison of the row value with 0.
                If dtTaxPattern.Rows(0)("ITaxRate") = 0 Then
                    pOutMsg = "Tax Rate is not set"
                    pOutSglTDSRate = 0
                    Return 0
                End If


                decTdsTaxamt = 0

                ' The rate is returned through pOutSglTDSRate even when the limit check below
                ' yields no tax, so callers can see the applicable rate alongside a zero amount.
                pOutSglTDSRate = CDec(dtTaxPattern.Rows(0)("ITaxRate"))

                ' A null Limit counts as 0, so any positive interest is taxed.
                dblLimit = IIf(IsDBNull(dtTaxPattern.Rows(0)("Limit")), 0, dtTaxPattern.Rows(0)("Limit"))

                ' The comparison is strict. With Limit 5000 and rate 10, interest of 5000 gives 0,
                ' while 6000 gives 6000*10/100 = 600.
                If pIntAmt > dblLimit Then
                    ' No rounding is applied. For example, 1234.56 at 7.5 gives 92.592.
                    decTdsTaxamt = ((pIntAmt * pOutSglTDSRate) / 100)
                End If

                Return decTdsTaxamt
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateTDSForSB", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites DueSilentInterest and duesilentpenal for the account with the passed amounts, so
    ''' repeat calls for the same figures leave them unchanged. Returns True or throws.
    ''' </summary>
    Public Function gUpdateLoanDetailIntInd7Details(ByVal pAcno As Double, ByVal pIntInd7Amt As Decimal, ByVal pPenalIntInd7Amt As Decimal, Optional ByVal pLastIntcalcDate As Object = Nothing) As Boolean
        Dim strSql As String
        Try


            strSql = "update LoanDetails set DueSilentInterest = " & pIntInd7Amt & " ,duesilentpenal = " & pPenalIntInd7Amt
            If getBankNature() = BankNatureEnum.NewZealand Then
                ' For NewZealand, the penal amount is added to DuePenal with null taken as 0. For
                ' example, DuePenal 100 plus 20 gives 120. Because this step is cumulative,
                ' calling twice adds the amount twice.
                strSql = strSql & " ,DuePenal = " & GetIsNullForSQL & "(Duepenal,0) + " & pPenalIntInd7Amt
                If pLastIntcalcDate IsNot Nothing Then
                    ' LastPenalCalcDate is set only when a date is supplied, and the value must
                    ' convert through CDate.
                    strSql = strSql & " ,LastPenalCalcDate ='" & CDate(pLastIntcalcDate).ToString(SQLDATEFORMAT(False), usCulture) & "'"
                End If

            End If

            strSql = strSql & " where acno=" & pAcno

            ExecuteQuery(strSql, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gUpdateLoanDetailIntInd7Details", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Drops any existing table of that name, then recreates it with the same ten columns in the
    ''' same order for Oracle and SQL Server. Rows from an earlier run are lost.
    ''' </summary>
    Public Sub CreateSbIntTempTable(ByVal strName As String)
        Dim strCreaTbTemp As String
        Try
            DropTableExist(strName, True)

            If DBType = DataBaseTypeEnum.Oracle Then
                strCreaTbTemp = "CREATE TABLE " & strName & "(" & _
               " Auto Number(10) NULL," & _
               " Acno number(15) NOT NULL," & _
               " IntFromDate date NOT NULL," & _
               " IntToDate date NOT NULL," & _
               "CrPattern number(7) NULL, " & _
               "ProductDate date NULL," & _
               "MonthID number(5) NULL," & _
               "ProductDays Number(7) NULL, " & _
                "CrProduct number(17,2) NULL," & _
                "	CrRate number(7,2) NULL " & _
                ") "
               ExecuteQuery(strCreaTbTemp, True, 180)
            Else
                strCreaTbTemp = "CREATE TABLE [dbo].[" & strName & "](" & _
               " [Auto] [int] NULL," & _
               " [Acno] [numeric](15, 0) NOT NULL," & _
               " [IntFromDate] [datetime] NOT NULL," & _
               " [IntToDate] [datetime] NOT NULL," & _
               "[CrPattern] [smallint] NULL, " & _
               "[ProductDate] [datetime] NULL," & _
               "[MonthID] [tinyint] NULL," & _
               "[ProductDays] [smallint] NULL, " & _
                "[CrProduct] [money] NULL," & _
                "	[CrRate] [smallmoney] NULL " & _
                ") ON [PRIMARY]"
                ExecuteQuery(strCreaTbTemp, False, 180)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateSbIntTempTable", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one row with two unnamed columns, maximum then minimum product day, with
    ''' nulls as 0, so callers must read the values by position. The table is empty when no
    ''' parameter row exists for that account type and branch.
    ''' </summary>
    Public Function GetMonthMinMaxProdDay(ByVal shtActype As Short, ByVal intBranchCode As Integer) As DataTable
        Dim strSql As String = String.Empty
        Try
            strSql = "select " & GetIsNullForSQL() & "(MaximumProductDay,0)," & GetIsNullForSQL() & _
            "(MinimumProductDay,0) from accounttypebranchparameters where code=" & shtActype & " and branchcode=" & intBranchCode
            If DBType = DataBaseTypeEnum.SqlServer Then
                Return OpenDataTable(strSql, "", False)
            Else
                Return OpenDataTable(strSql, "", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthMinMaxProdDay", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Prefixes "Insert Into " plus the table name to strSql. strSql must therefore start with
    ''' whatever legally follows a table name, such as a space and a SELECT. Without a column list,
    ''' values land in the column order set by CreateSbIntTempTable. Returns True or throws.
    ''' </summary>
    Public Function CalNewSavingInt(ByVal strSql As String, ByVal strTemtblName As String, ByVal dtUserInputStDate As Date, ByVal dtUserInputEndDate As Date, ByVal strRptDesc As String) As Boolean
        Try

            If DBType = DataBaseTypeEnum.SqlServer Then
                ExecuteQuery("Insert Into " & strTemtblName & strSql, False, 180)
            Else
                ExecuteQuery("Insert Into " & strTemtblName & strSql, True, 180)
            End If

            CalNewSavingInt = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalNewSavingInt", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' No setup beyond the DataCommon constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub


End Class
