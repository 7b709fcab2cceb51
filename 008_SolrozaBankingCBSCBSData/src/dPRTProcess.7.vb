' Builds read-only SQL queries that feed printed output: cash and transfer vouchers for one day,
' outward and inward cheque return memos over account, date and branch ranges, and a fixed deposit
' acknowledgement for one deposit. Each method assembles SQL text in a StringBuilder or string,
' runs it through OpenDataTable and returns the resulting DataTable. Every method also rethrows
' any exception wrapped by LANVOVEXError with its own method name and gModuleName. Null handling
' comes from GetIsNullForSQL and date literals from GetDateStringForSQL, so the text follows the
' database in use. GetCashVoucherPrint uses GetNumericInList to normalise a caller-supplied list
' of entry numbers before placing it in an IN clause.
Imports System.Text
Imports System.Collections.Generic
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dPRTProcess
    Inherits clsCommon
#Region "Business Logic For Printing Processes"
    ''' <summary>
    ''' Returns unprinted voucher rows of one date and one branch code. PType = 1 gives cash
    ''' vouchers: cash-type rows, plus transfer-type rows that carry denomination data. Any other
    ''' PType gives transfer vouchers: rows at a currency rate of 1, plus rows at any other rate
    ''' that carry no denomination data. Each half is joined in a UNION ALL. Both halves receive the
    ''' same optional filter fragment SqlSClause and the same extra columns, so their column lists
    ''' stay aligned.
    ''' </summary>
    Public Function GetCashVoucherPrint(ByVal pCurr As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal sRecno As Double, ByVal Erecno As Double, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal StDate As Object, ByVal RePrint As Boolean, ByVal WorkingDate As Object, ByVal pBranchCode As Integer, ByVal UpdateFlg As Boolean, ByVal PType As Integer, Optional ByRef pList As String = "", Optional ByVal AcClose As Boolean = False, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pBankNature As Integer = 0, Optional ByVal scrollId As Integer = 0, Optional blnIsBGBatch As Boolean = False) As DataTable
        ''Purpose          : To select the Open Voucher to be printed on that particular Date
        ''Modified Date    :06/04/06
        Dim SqlTxt As StringBuilder = New StringBuilder
        Dim Tmpdt As DataTable
        Dim tblname As String
        Dim SqlSClause As String
        ' A zero EndAmt means no upper limit. For example, StAmt 500 and EndAmt 0 become "between
        ' 500 and 9999999999999". The bound only matters when StAmt is non-zero.
        If EndAmt = 0 Then EndAmt = 9999999999999D
        ' Extra select-list text, empty unless the bank is multi-currency and mShowSecondDate is
        ' set. Both union halves splice in the same text, which keeps their column counts equal.
        Dim StrCrHistDrHistqry As String = ""
        SqlSClause = ""
        Try
            ' The current day reads DailyTransactions. A StDate earlier than WorkingDate reads the
            ' monthly table named by GetTrnMonthTableName. The comparison fails if either value
            ' can't be converted by CDate.
            tblname = "DailyTransactions"
            If CDate(StDate) < CDate(WorkingDate) Then tblname = GetTrnMonthTableName(CDate(StDate), True)
            If pBankNature = BankNatureEnum.MultiCurrency Then
                If mShowSecondDate Then
                    ' Cash vouchers add only the region date of the transaction date. Transfer
                    ' vouchers also add the region date of the cheque date. Each is looked up in
                    ' RegionDateMst by the English date.
                    If PType = 1 Then
                        StrCrHistDrHistqry = ",(Select RegionDate from RegionDateMst where Englishdate = d.TrnDate) as TrnDateReg  "
                    Else
                        StrCrHistDrHistqry = " , (Select RegionDate from RegionDateMst where Englishdate = d.TrnDate) as TrnDateReg ,  (Select RegionDate from RegionDateMst where Englishdate = d.ChequeDate) as ChequeDateReg  "
                    End If
                End If
            End If
            ' The account range is applied only for a non-zero StAcno, and EndAcno is used as
            ' given. With StAcno 100 and EndAcno 0, BETWEEN matches nothing.
            If StAcno <> 0 Then
                SqlSClause += " and d.acno between " & StAcno & " and " & EndAcno & "  "
            End If
            If StAmt <> 0 Then
                SqlSClause += " and d.amount between " & StAmt & " and " & EndAmt & "  "
            End If
            ' Closed accounts (status 9) are dropped unless AcClose is set. A null status counts
            ' as 0, so rows without a matching account are kept.
            If Not (AcClose) Then
                SqlSClause += " and " + GetIsNullForSQL() + "(a.status,0)<>9"
            End If
            ' An explicit list of entry numbers takes precedence over the sRecno..Erecno range. A
            ' non-numeric entry in pList makes GetNumericInList throw, and that surfaces through
            ' LANVOVEXError.
            If pList <> "" Then
                SqlSClause += " and  d.auto in ( " & GetNumericInList(pList) & ")  "
            ElseIf sRecno <> 0 Then
                ' The entry-number range is used only when pList is empty. A zero sRecno means no
                ' entry-number filter.
                SqlSClause += " and d.auto between " & sRecno & " and " & Erecno & "  "
            End If
            If pCurr.Trim <> "" Then
                ' The currency match ignores case on both sides. Single quotes are doubled so the
                ' code stays a single SQL literal.
                SqlSClause += " and UPPER(d.CurrencyCode) = '" & pCurr.ToUpper.Replace("'", "''") & "' "
            End If
            If PType = 1 Then
                ' First half: cash rows. For a funds-transfer row, or a row on the currency's
                ' nostro GL account, the printed account number and name come from the active leg
                ' of the same batch whose crdr is this row's crdr plus 2. For example, crdr 1
                ' takes the crdr 3 leg. Each scalar subquery must find at most one such leg.
                SqlTxt.Append(" select  d.TrnDate,case when d.fundstrf = 1 or d.acno = cu.NostroGLAcno then (Select Acno From " & tblname & " where trndate = d.trndate and tdbatchnumber = d.tdbatchnumber and crdr = (d.crdr + 2) and status = 0) else d.acno end as acno,d.Type, case when d.fundstrf = 1 or d.acno = cu.NostroGLAcno then (Select Name From Accounts a, " & tblname & " a1 where a1.acno = a.acno and trndate = d.trndate and tdbatchnumber = d.tdbatchnumber and crdr = d.crdr + 2 and a1.status = 0) else a.Name end as Name,d.Auto auto,d.CurrencyAmount, c.C1000,c.C500,c.C100,c.c50, ")
                SqlTxt.Append(" c.c20,c.c10,c.C5,c.c2,c.c1,c.coins,c.C200, at.Alphacode,d.Particulars,t.BuyingRate,t.sellingrate,c.Amount,d.CurrencyRate,d.Crdr,d.EntryTime " & StrCrHistDrHistqry & " ,d.cashieroption,c.optionId CashierOptionId,d.CurrencyCode,d.tdbatchnumber,d.EntryNode,d.Scrollid,(Select Name From Users where Code=d.operator) as OperatorName,(Select Name From Users where Code=d.supervisor) as AuthorisedByName,d.ChequeDate ,d.ChequeNumber  ")
                ' Denomination counts come from the cashier entry matching this row's auto,
                ' cashier auto, date and scroll.
                SqlTxt.Append(" from " & tblname & " d Left Outer join CashierTransactions c on d.auto = c.dailyauto and d.CashierAuto = c.auto and d.trndate=c.trndate ")
                SqlTxt.Append(" and d.ScrollId = c.ScrollId left Outer Join Accounts a on d.acno = a.acno ")
                SqlTxt.Append(" left Outer Join AccountType at on at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) ")
                ' The cross-currency rates attach only when the transaction, account and cashier
                ' row share one account number. With no cashier row, BuyingRate and sellingrate
                ' come back null.
                SqlTxt.Append(" Left Outer Join  trnCrossCurrency t On d.AcNo = t.acno   and a.acno = t.acno  and c.acno = t.acno  ")
                SqlTxt.Append(" and d.auto = t.dailyAuto and d.TrnDate = t.TrnDate and d.TransactionCode = t.TransactionCode  left outer join currency cu on d.currencycode =cu.Code   ")
                SqlTxt.Append(" where d.trndate ='" & GetDateStringForSQL(CDate(StDate), False) & "'  and d.status  = 0  ")
                ' Rows are matched on TransactionCode against pBranchCode. Except for FINO banks,
                ' rows already marked PrintVoucher = 1 are skipped, with null counted as not
                ' printed.
                SqlTxt.Append(" and d.TransactionCode = " & pBranchCode & IIf(pBankNature = BankNatureEnum.FINO, "", "  and " + GetIsNullForSQL() + "(d.PrintVoucher,0) <> 1 "))
                ' Rows whose account Authorised flag is non-zero are left out, with null counted
                ' as 0. Commission vouchers are also excluded before the shared filters are
                ' appended.
                SqlTxt.Append(" and " + GetIsNullForSQL() + "(a.Authorised,0) = 0  and vouchertype <> " & EnumTransactionFromType.CABC_COMMISSION & SqlSClause & " ")
                If getBankNature() = BankNatureEnum.Petroleum Then
                    ' For Petroleum banks, types must be below 26 and either cash types or type
                    ' 11. A row from voucher source 13 is always kept; other sources need crdr 1
                    ' or 4.
                    SqlTxt.Append(" and d.Type<26 and (d.Type  in (select code from transactiontype where cash =1) or d.type=11) and  (d.vouchertakenfrom = 13 or (d.vouchertakenfrom <> 13 and (d.crdr =1 or d.crdr =4)))")
                Else
                    SqlTxt.Append(" and  (d.Type  in (select code from transactiontype where cash =1)  or d.vouchertakenfrom=13)")
                End If
                ' Drops any batch that has a leg booked on a nostro GL account under a different
                ' branch code on the same date.
                SqlTxt.Append(" and d.TDBatchNumber not in (select TDBatchNumber from " & tblname & " m2 where m2.TrnDate=d.TrnDate and m2.BranchCode<>d.BranchCode and m2.Acno in (select NostroGLAcno from currency)) ")
                ' Second half: an outer select over a derived table resolves operator and
                ' supervisor names. Its columns must stay in the same order and number as the
                ' first half, or the UNION ALL fails.
                SqlTxt.Append(" union all select   d.TrnDate,d.acno acno,d.Type,d.Name,d.Auto auto,d.CurrencyAmount, d.C1000,d.C500,d.C100,d.c50, ")
                SqlTxt.Append(" d.c20,d.c10,d.C5,d.c2,d.c1,d.coins,d.C200, d.Alphacode,d.Particulars,d.BuyingRate,d.sellingrate ,d.Amount ,d.CurrencyRate,d.Crdr,d.EntryTime  " & StrCrHistDrHistqry & " ,d.cashieroption,d.CashierOptionId,d.CurrencyCode,d.tdbatchnumber,d.EntryNode,d.Scrollid,(Select Name From Users where Code=d.operator) as OperatorName,(Select Name From Users where Code=d.supervisor) as AuthorisedByName,d.ChequeDate ,d.ChequeNumber  ")
                ' Account and name resolution for transfer rows. A non-nostro funds-transfer row
                ' takes its crdr+2 counterpart. A nostro row whose branch differs from its
                ' transaction code takes the batch's account that is not a nostro, head-office or
                ' teller GL account. Other rows keep their own account.
                SqlTxt.Append("  From ( select  Distinct d.TrnDate,case when d.fundstrf = 1 and d.acno not in (select NostroGLAcno from Currency) then  (Select Acno From " & tblname & " where trndate = d.trndate and tdbatchnumber = d.tdbatchnumber and crdr = (d.crdr + 2) and status = 0)  when d.branchcode<>d.transactioncode and d.Acno in (select NostroGLAcno from Currency) then (select acno From " & tblname & " where trndate = d.trndate and tdbatchnumber = d.tdbatchnumber and acno not in (select NostroGLAcno from Currency union select hoaccountnumber from BranchHOAccounts union select tellerglacno from cashieraccounts) )  else d.acno end as acno,d.Type, case when d.fundstrf = 1 and d.acno not in (select NostroGLAcno from Currency) then (Select Name From Accounts a, " & tblname & " a1 where a1.acno = a.acno and trndate = d.trndate and tdbatchnumber = d.tdbatchnumber and crdr = d.crdr + 2 and a1.status = 0)  when d.branchcode<>d.transactioncode and d.Acno in (select NostroGLAcno from Currency) then (select Name From " & tblname & " a1, Accounts a where a1.acno=a.acno and trndate = d.trndate and tdbatchnumber = d.tdbatchnumber and a1.acno not in (select NostroGLAcno from Currency union select hoaccountnumber from BranchHOAccounts union select tellerglacno from cashieraccounts) )  else a.Name end as Name,d.Auto,d.CurrencyAmount, c.C1000,c.C500,c.C100,c.c50, ")
                SqlTxt.Append(" c.c20,c.c10,c.C5,c.c2,c.c1,c.coins,c.C200, at.Alphacode,d.Particulars,t.BuyingRate,t.sellingrate, c.Amount ,d.CurrencyRate,d.Crdr,d.EntryTime " & StrCrHistDrHistqry & " ,d.cashieroption,c.optionId CashierOptionId,d.CurrencyCode,d.tdbatchnumber,d.EntryNode,d.Scrollid,d.operator,d.supervisor,d.ChequeDate ,d.ChequeNumber  ")
                SqlTxt.Append(" from " & tblname & " d Left Outer join CashierTransactions c on d.CashierAuto = c.auto and d.trndate=c.trndate ")
                SqlTxt.Append(" and d.ScrollId = c.ScrollId left Outer Join Accounts a on d.acno = a.acno ")
                SqlTxt.Append(" left Outer Join AccountType at on at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) ")
                SqlTxt.Append(" Left Outer Join  trnCrossCurrency t On d.AcNo = t.acno and a.acno = t.acno  and c.acno = t.acno  ")
                SqlTxt.Append(" and d.auto = t.dailyAuto and d.TrnDate = t.TrnDate and d.TransactionCode = t.TransactionCode ")
                SqlTxt.Append(" where d.trndate ='" & GetDateStringForSQL(CDate(StDate), False) & "'  and d.status  = 0 and d.Type<26 and d.Type  in (select code from transactiontype where transfer =1)  ")
                SqlTxt.Append(" and d.TransactionCode = " & pBranchCode & IIf(pBankNature = BankNatureEnum.FINO, "", "  and " + GetIsNullForSQL() + "(d.PrintVoucher,0) <> 1 "))
                ' Keeps transfer rows that aren't funds transfers and are either at a foreign rate
                ' or on a nostro account. Null flags and null rates count as 0.
                SqlTxt.Append(" and " + GetIsNullForSQL() + "(a.Authorised,0) = 0 and " + GetIsNullForSQL() + "(D.FundsTrf,0) = 0 and (" + GetIsNullForSQL() + "(d.CurrencyRate,0) <> 1 OR d.Acno in (select NostroGLAcno from Currency)) " & SqlSClause & " ) d  ")
                ' Only transfer rows with at least one denomination column filled reach the cash
                ' voucher list.
                SqlTxt.Append(" where  (d.C1000 is not Null or d.C500 Is Not Null or d.C100 Is Not Null or d.c50 Is Not Null or d.c20 ")
                SqlTxt.Append(" Is Not Null or d.c10 Is Not Null or d.C5 Is Not Null or d.c2 Is Not Null or d.c1 Is Not Null or d.coins Is Not Null or d.C200 is not null ) ")

            Else
                Dim ScrollIdKeyCon As String = ""
                ' A positive scrollId limits both halves of the transfer query to that scroll.
                ' Zero or negative means every scroll.
                If scrollId > 0 Then
                    ScrollIdKeyCon = " and d.ScrollId = " & scrollId
                End If
                ' First half for transfer vouchers: rows at currency rate exactly 1. A null rate
                ' counts as 0 and is excluded here.
                SqlTxt.Append(" select  Distinct d.TrnDate,d.acno acno,d.Type,a.Name,d.Auto auto,d.CurrencyAmount, c.C1000,c.C500,c.C100,c.c50, ")
                SqlTxt.Append(" c.c20,c.c10,c.C5,c.c2,c.c1,c.coins,c.C200, at.Alphacode,d.Particulars,t.BuyingRate,t.sellingrate ,d.ChequeDate ,d.ChequeNumber ,c.Amount ,d.CurrencyRate,d.Crdr,d.EntryTime " & StrCrHistDrHistqry & " ,d.cashieroption,c.optionId CashierOptionId,d.CurrencyCode,d.tdbatchnumber,d.EntryNode,d.Scrollid,(Select Name From Users where Code=d.operator) as OperatorName,(Select Name From Users where Code=d.supervisor) as AuthorisedByName ")
                SqlTxt.Append(" from " & tblname & " d Left Outer join CashierTransactions c on d.auto = c.dailyauto and d.CashierAuto = c.auto  and d.trndate=c.trndate ")
                SqlTxt.Append(" and d.ScrollId = c.ScrollId left Outer Join Accounts a on d.acno = a.acno ")
                SqlTxt.Append(" left Outer Join AccountType at on at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) ")
                SqlTxt.Append(" Left Outer Join  trnCrossCurrency t On d.AcNo = t.acno and a.acno = t.acno  and c.acno = t.acno  ")
                SqlTxt.Append(" and d.auto = t.dailyAuto and d.TrnDate = t.TrnDate and d.TransactionCode = t.TransactionCode ")
                SqlTxt.Append(" where d.trndate ='" & GetDateStringForSQL(CDate(StDate), False) & "'  and d.status  = 0 and d.Type<26  and d.Type  in (select code from transactiontype where transfer =1)  ")
                If getBankNature() = BankNatureEnum.Petroleum Then
                    ' For Petroleum banks, rows from voucher source 13 stay only when their
                    ' cashier option is 12 or 13.
                    SqlTxt.Append(" and ( d.vouchertakenfrom <> 13 or (d.vouchertakenfrom = 13 and d.CashierOption in (12,13)) ) ")
                End If
                SqlTxt.Append(" and d.TransactionCode = " & pBranchCode & IIf(pBankNature = BankNatureEnum.FINO, "", "  and " + GetIsNullForSQL() + "(d.PrintVoucher,0) <> 1 "))
                ' Skips every batch that has any leg with crdr 1 or 4 on the same date.
                SqlTxt.Append(" and d.tdbatchnumber not in (Select tdbatchnumber from " & tblname & " where trndate=d.trndate and crdr in (1,4) )")
                ' Without blnIsBGBatch, funds-transfer rows are excluded. With it, rows on
                ' head-office accounts from BranchHOAccounts are excluded instead, and funds
                ' transfers are allowed.
                SqlTxt.Append(" and " + GetIsNullForSQL() + "(a.Authorised,0) = 0 and " & IIf(Not blnIsBGBatch, GetIsNullForSQL() + "(D.FundsTrf,0) = 0 ", "d.acno not in (select HOAccountNumber from BranchHOAccounts where HOAccountNumber is not null) ") & " and  " & GetIsNullForSQL() & "(d.CurrencyRate,0) = 1  " & SqlSClause & " And d.TDbatchNumber not in (Select TDBatchNumber From " & tblname & " where Trndate = '" & GetDateStringForSQL(CDate(StDate), False) & "' and crdr in (1,4) and FundsTrf = 1 and status = 0)")
                If scrollId > 0 Then
                    SqlTxt.Append(ScrollIdKeyCon)
                End If
                ' Second half for transfer vouchers: rows at a rate other than 1 that carry no
                ' denomination data. Here the scroll and shared filters apply inside the derived
                ' table.
                SqlTxt.Append(" union all select   d.TrnDate,d.acno acno,d.Type,d.Name,d.Auto auto,d.CurrencyAmount, d.C1000,d.C500,d.C100,d.c50, ")
                SqlTxt.Append(" d.c20,d.c10,d.C5,d.c2,d.c1,d.coins,d.C200, d.Alphacode,d.Particulars,d.BuyingRate,d.sellingrate  ,d.ChequeDate ,d.ChequeNumber ,d.Amount,d.CurrencyRate,d.Crdr,d.EntryTime  " & StrCrHistDrHistqry & " ,d.cashieroption,d.CashierOptionId,d.CurrencyCode,d.tdbatchnumber,d.EntryNode,d.Scrollid,(Select Name From Users where Code=d.operator) as OperatorName,(Select Name From Users where Code=d.supervisor) as AuthorisedByName ")
                SqlTxt.Append("  From ( select  Distinct d.TrnDate,d.acno,d.Type,a.Name,d.Auto,d.CurrencyAmount, c.C1000,c.C500,c.C100,c.c50, ")
                SqlTxt.Append(" c.c20,c.c10,c.C5,c.c2,c.c1,c.coins,c.C200, at.Alphacode,d.Particulars,t.BuyingRate,t.sellingrate ,d.ChequeDate ,d.ChequeNumber ,c.Amount,d.CurrencyRate,d.Crdr,d.EntryTime " & StrCrHistDrHistqry & " ,d.cashieroption,c.optionId CashierOptionId,d.CurrencyCode,d.tdbatchnumber,d.EntryNode,d.Scrollid,d.operator,d.supervisor")
                SqlTxt.Append(" from " & tblname & " d Left Outer join CashierTransactions c on d.auto = c.dailyauto and d.CashierAuto = c.auto   and d.trndate=c.trndate ")
                SqlTxt.Append(" and d.ScrollId = c.ScrollId left Outer Join Accounts a on d.acno = a.acno ")
                SqlTxt.Append(" left Outer Join AccountType at on at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) ")
                SqlTxt.Append(" Left Outer Join  trnCrossCurrency t On d.AcNo = t.acno and a.acno = t.acno  and c.acno = t.acno  ")
                SqlTxt.Append(" and d.auto = t.dailyAuto and d.TrnDate = t.TrnDate and d.TransactionCode = t.TransactionCode ")
                SqlTxt.Append(" where d.trndate ='" & GetDateStringForSQL(CDate(StDate), False) & "'  and d.status  = 0 and d.Type<26  and d.Type  in (select code from transactiontype where transfer =1) ")
                If getBankNature() = BankNatureEnum.Petroleum Then
                    SqlTxt.Append(" and ( d.vouchertakenfrom <> 13 or (d.vouchertakenfrom = 13 and d.CashierOption in (12,13)) ) ")
                End If
                SqlTxt.Append(" and d.TransactionCode = " & pBranchCode & IIf(pBankNature = BankNatureEnum.FINO, "", "  and " + GetIsNullForSQL() + "(d.PrintVoucher,0) <> 1 "))
                SqlTxt.Append(" and d.tdbatchnumber not in (Select tdbatchnumber from " & tblname & " where trndate=d.trndate and crdr in (1,4) )")
                SqlTxt.Append(" and " + GetIsNullForSQL() + "(a.Authorised,0) = 0 and " & IIf(Not blnIsBGBatch, GetIsNullForSQL() + "(D.FundsTrf,0) = 0 ", "d.acno not in (select HOAccountNumber from BranchHOAccounts where HOAccountNumber is not null) ") & " and " & GetIsNullForSQL() & "(d.CurrencyRate,0) <> 1 " & ScrollIdKeyCon & SqlSClause & " ) d  ")
                ' A foreign-rate transfer row appears here only when every denomination column is
                ' null.
                SqlTxt.Append(" where  (d.C1000 Is Null and d.C500 Is Null and d.C100 Is Null and d.c50 Is Null and  d.c20 ")
                SqlTxt.Append(" Is Null and  d.c10 Is Null and d.C5 Is Null and d.c2 Is Null and d.c1 Is Null and d.coins Is Null and d.C200 is null ) ")
            End If

            If DBType = DataBaseTypeEnum.DB2 Then
                ' Rows come back ordered by entry number, then account, across both union halves.
                SqlTxt.Append(" order by Auto,acno ")
            Else
                SqlTxt.Append(" order by Auto,acno ")
            End If
            Tmpdt = OpenDataTable(SqlTxt.ToString, "", True)
            Return Tmpdt
        Catch ex As Exception
            ' Any failure, including a bad pList entry or an unconvertible date, surfaces as the
            ' LANVOVEXError result tagged with this method's name.
            Throw LANVOVEXError(ex, "GetCashVoucherPrint", gModuleName, True)
        Finally
            SqlTxt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits pValues on commas, trims each token, parses it as a Long with the invariant culture,
    ''' and rejoins the results with commas. For example, " 12, 007 ,-3" becomes "12,7,-3". An empty
    ''' token such as in "5," throws FormatException, and a value beyond the Long range throws
    ''' OverflowException. Only plain integers can therefore reach the IN list.
    ''' </summary>
    Private Function GetNumericInList(ByVal pValues As String) As String
        Dim parts As New List(Of String)
        For Each token As String In pValues.Split(","c)
            parts.Add(Long.Parse(token.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", parts.ToArray())
    End Function

    ''' <summary>
    ''' Returns outward return records within an account range, an inclusive date range and an
    ''' inclusive branch range. Each record is joined to its clearing bank, clearing branch, home
    ''' branch, account and account type. Inner joins drop any record missing one of these matches.
    ''' Returns with status 9 are excluded, with null counted as 0.
    ''' </summary>
    Public Function GetOutwdReturnMemo(ByVal Sbrcode As Integer, ByVal eBrcode As Integer, ByVal StDate As DateTime, ByVal Endate As DateTime, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal RePrint As Boolean, ByVal WorkingDate As DateTime) As DataTable
        'Purpose        : To Select Details of Outward Return Memo.
        ' Created Date  : 01/04/2006
        '---------------------------------------------------
        Dim SqlTxt As New StringBuilder()
        Dim Tmpdt As DataTable
        Try
            SqlTxt.Append("select c.name as cbank,br.name as cbr, i.* ,")
            ' Only the first reason gets a description. It is looked up in returnreason for the
            ' EN-US language, ignoring case.
            SqlTxt.Append(" (select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.reason1) ReaDesc1, ")
            SqlTxt.Append(" a.name ,a.actype,t.accountname,t.alphacode, a.CurrencyCode,b.citycode  ")
            SqlTxt.Append(" from OutwardReturn i,ClearingBanks c,ClearingBranches br,branchmaster b,accounts a ,accounttype t ")
            ' The clearing bank and clearing branch must be in the same city as the record's home
            ' branch. The account type must match on both code and currency.
            SqlTxt.Append(" Where i.Acno = a.Acno And i.branchcode = b.Code And i.BankCode = c.Code And b.CityCode = c.CityCode ")
            SqlTxt.Append(" and i.ClgBranchCode =br.code and b.citycode = br.citycode and i.bankcode =br.bankcode and a.actype = t.code  and UPPER(a.currencycode) = UPPER(t.currencycode) and " + GetIsNullForSQL() + "(i.status,0) <>9 ")
            ' Both ranges are inclusive. A start later than the end, such as StAcno 200 with
            ' EndAcno 100, returns an empty table.
            SqlTxt.Append(" and a.acno between " & StAcno & " and " & EndAcno & " and i.trndate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "'")
            ' The branch range must hold for both the account's branch and the return's branch.
            SqlTxt.Append(" and a.branchcode  between " & Sbrcode & " and " & eBrcode & " and i.BranchCode between " & Sbrcode & " and " & eBrcode)
            SqlTxt.Append(" order by a.acno")
            Tmpdt = OpenDataTable(SqlTxt.ToString, "", True)
            Return Tmpdt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOutwdReturnMemo", gModuleName, True)
        Finally
            SqlTxt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works like GetOutwdReturnMemo but reads inwardreturn and resolves five reason descriptions.
    ''' The same joins, status 9 exclusion, inclusive ranges and ordering by account apply.
    ''' </summary>
    Public Function GetIwdReturnMemo(ByVal Sbrcode As Integer, ByVal eBrcode As Integer, ByVal StDate As DateTime, ByVal Endate As DateTime, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal RePrint As Boolean, ByVal WorkingDate As DateTime) As DataTable
        'Purpose        : To Select Details of Inward Return Memo.
        ' Created Date  : 01/04/2006
        '---------------------------------------------------
        Dim SqlTxt As New StringBuilder()
        Dim Tmpdt As DataTable
        Try
            SqlTxt.Append("select c.name as cbank,br.name as cbr, i.* ,")
            SqlTxt.Append(" (select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.reason1) ReaDesc1, ")
            ' Each reason column gets its own EN-US description. A reason code with no match
            ' yields null for that column only.
            SqlTxt.Append(" (select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.reason2) ReaDesc2, ")
            SqlTxt.Append(" (select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.reason3) ReaDesc3, ")
            SqlTxt.Append(" (select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.reason4) ReaDesc4, ")
            SqlTxt.Append(" (select reasonhead from returnreason where UPPER(langid) ='EN-US' and code = i.reason5) ReaDesc5 ")
            SqlTxt.Append(" ,a.name ,a.actype,t.accountname,t.alphacode, a.CurrencyCode,b.citycode  ")
            SqlTxt.Append(" from inwardreturn i,ClearingBanks c,ClearingBranches br,branchmaster b,accounts a ,accounttype t ")
            SqlTxt.Append(" Where i.Acno = a.Acno And i.branchcode = b.Code And i.BankCode = c.Code And b.CityCode = c.CityCode ")
            SqlTxt.Append(" and  i.ClgBranchCode =br.code and b.citycode = br.citycode and i.bankcode =br.bankcode and a.actype = t.code  and UPPER(a.currencycode) = UPPER(t.currencycode) and " + GetIsNullForSQL() + "(i.status,0) <>9 ")
            SqlTxt.Append(" and a.acno between " & StAcno & " and " & EndAcno & " and i.trndate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "'")
            SqlTxt.Append(" and a.branchcode between " & Sbrcode & " and " & eBrcode & " and i.BranchCode between " & Sbrcode & " and " & eBrcode)
            SqlTxt.Append(" order by a.acno")
            Tmpdt = OpenDataTable(SqlTxt.ToString, "", True)
            Return Tmpdt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIwdReturnMemo", gModuleName, True)
        Finally
            SqlTxt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns today's DailyTransactions rows for one account and one deposit number flagged
    ''' printimmediate = 1. Each row is joined to its deposit master entry, account and transaction
    ''' type name. Inner joins drop rows with no matching deposit master or account.
    ''' </summary>
    Public Function GetFdAcknowledgement(ByRef StAcno As Double, ByRef DepNo As Double, ByRef RePrint As Boolean, ByRef WorkingDate As Object) As DataTable
        ''Purpose          : To Do the Fixed 'Acknowledgement For Specific TransactionNumber given
        ''Modified Date    :06/04/06
        Dim SqlStr As String
        Dim Tmpdt As DataTable
        Try
            ' Account and deposit number are compared for exact equality. A value that matches no
            ' row gives an empty table rather than an error.
            SqlStr = "select d.BranchCode,d.Acno,d.DepositNumber,Scheme,ReceiptNumber,DepositAmount, DepositDate," & _
                                "DepositSource,PeriodMonth,PeriodDays,Country, InterestRate,InterestFrequency,InterestAmount,InterestProvision," & _
                                " InterestPaid,MaturityAmount,MaturityDate,InstallmentFrequency, InstallmentAmount," & _
                                "DueInstallament,PaidInstallment,RenewalDate, s.CurrencyCode, NoOfRenewal,TotalRenewal,s.name," & _
                                " d.* ,t.name as tname from depositmaster dm,transactiontype t,accounts s,dailytransactions d" & _
                                " Where d.Acno = s.Acno And d.Acno = dm.Acno And d.DepositNumber = dm.DepositNumber And t.Code = d.Type and d.printimmediate =1" & _
                                " and d.acno  =" & StAcno & " and d.depositnumber = " & DepNo
            ' A null PrintVoucher counts as 0, so an unprinted row is kept when RePrint is
            ' false.
            If Not RePrint Then
                SqlStr = SqlStr & " and " + GetIsNullForSQL() + "(d.PrintVoucher,0) <> 1 "
            End If
            ' The result table takes the inherited TableName rather than an empty name.
            Tmpdt = OpenDataTable(SqlStr, TableName, True)
            Return Tmpdt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFdAcknowledgement", gModuleName, True)
        End Try
    End Function
#End Region

End Class
