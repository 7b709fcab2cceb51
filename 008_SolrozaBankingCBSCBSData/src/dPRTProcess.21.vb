' Builds and runs the query that lists unprinted voucher rows for printing by transaction batch.
' The caller's list of voucher autos is first turned into the set of batches those vouchers belong
' to, and the rows of those batches are returned. GetCashVoucherPrintWelvariaForBatch picks the
' daily or monthly transaction table and gets the batch numbers with the help of
' GetVoucherAutoListForSQL. It then joins two SELECTs with UNION ALL: one for rows whose currency
' rate is 1 and one for every other rate. PType chooses cash-type or transfer-type rows in both
' halves.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.GeneralInfo
Imports Solroza.Banking.CBS.Enums.GeneralEnum


Partial Public Class dPRTProcess : Inherits clsCommon


    '// Declare Module Variables


#Region " Functions "

    ''' <summary>
    ''' Returns one DataTable with the rows of every batch touched by pList, sorted by batch and
    ''' then account. If pList is empty or matches no batch, the table has no rows. When pBankNature
    ''' is 7 and mShowSecondDate is set, extra regional-date columns are added.
    ''' </summary>
    Public Function GetCashVoucherPrintWelvariaForBatch(ByVal StDate As Object, ByVal RePrint As Boolean, ByVal WorkingDate As Object, ByVal pBranchCode As Int32, ByVal UpdateFlg As Boolean, ByVal PType As Int32, Optional ByRef pList As String = "", Optional ByVal AcClose As Boolean = False, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pBankNature As Integer = 0) As DataTable


        Dim SelectSQL As String
        ' Holds the table name that is placed in both halves of the union and in the batch lookup,
        ' so all three read the same rows.
        Dim mTransactionTable As String
        Dim dt As DataTable
        Dim mItemsOfSalesLedgerRep As String = ""
        Dim mStatus As String = ""
        ' Comma-separated batch numbers that go unquoted into both IN clauses.
        Dim mBatchNumber As String = ""
        Dim dtBatchN As DataTable
        Dim cntBatch As Integer

        Try

            mTransactionTable = "DailyTransactions"
            ' For a past date, the rows are read from the table named by GetTrnMonthTableName
            ' instead of DailyTransactions.
            If CDate(StDate) < CDate(WorkingDate) Then mTransactionTable = Me.GetTrnMonthTableName(StDate, True)

            ' The same fragment is inserted into both halves of the union, so their column lists
            ' stay the same length and order.
            If pBankNature = 7 Then
                If mShowSecondDate = True Then
                    If PType = 1 Then
                        mItemsOfSalesLedgerRep = ",(Select RegionDate from RegionDateMst where Englishdate = d.TrnDate) as TrnDateReg  "
                    Else
                        mItemsOfSalesLedgerRep = " , (Select RegionDate from RegionDateMst where Englishdate = d.TrnDate) as TrnDateReg , " & _
                                                 " (Select RegionDate from RegionDateMst where Englishdate = d.ChequeDate) as ChequeDateReg  "
                    End If
                End If
            End If

            ' When AcClose is False, rows on closed accounts are dropped. A missing account status
            ' is read as 0.
            If AcClose = False Then
                mStatus = mStatus & " and " & GetIsNullForSQL() & "(a.status,0)<>" & StatusEnum.Closed
            End If
            If pList <> "" Then

                dtBatchN = New DataTable

                ' Finds the distinct batch numbers of the listed vouchers on StDate. The auto
                ' values are checked as numbers before they go into the IN list.
                dtBatchN = OpenDataTable("Select distinct  TDBatchNumber from " & mTransactionTable & " where TrnDate='" & GetDateStringForSQL(StDate, False) & "'" & " and auto in (" & GetVoucherAutoListForSQL(pList) & ") ", "", True)
                For cntBatch = 0 To dtBatchN.Rows.Count - 1
                    mBatchNumber = mBatchNumber & dtBatchN.Rows(cntBatch).Item("TDBatchNumber") & ","
                Next
                If mBatchNumber <> "" Then
                    ' Trims the trailing comma left by the loop. For example, batches 12 and 15
                    ' give "12,15," and then "12,15".
                    mBatchNumber = Left(mBatchNumber, Len(mBatchNumber) - 1)
                End If
            End If
            ' IN (NULL) is never true in SQL, so an empty batch list makes the query return no
            ' rows instead of failing on IN ().
            If mBatchNumber = "" Then mBatchNumber = "NULL"

            ' The first half keeps rows whose CurrencyRate, with null read as 0, equals exactly 1.
            ' It joins cashier denominations, account type, cross-currency rates and operator and
            ' supervisor names.
            SelectSQL = _
                        " select  Distinct  d.TrnDate,d.acno acno,d.Type,a.Name,d.Auto,d.CurrencyAmount,d.Amount, c.C1000,c.C500,c.C100,c.c50, " & _
                        " c.c20,c.c10,c.C5,c.c2,c.c1,c.coins,c.C200, at.Alphacode,d.Particulars,t.BuyingRate,t.sellingrate ,d.ChequeDate ,d.ChequeNumber ,c.Amount ," & _
                        "d.CurrencyRate,d.Crdr,d.EntryTime,d.EntryNode ,d.CurrencyCode,a.CurrencyCode acCurrencyCode, d.TDBatchNumber TDBatchNumber " & _
                        mItemsOfSalesLedgerRep & _
                        "  ,opr.Alphacode Operator,Auth.Alphacode AuthorisedBy,d.cashieroption,opr.name OperatorName,Auth.name AuthorisedByName,c.optionId CashierOptionId,tcc.CurrencyRate tcc_CurrencyRate,tcc.ToCurrencyRate tcc_ToCurrencyRate " & _
                        " from " & mTransactionTable & " d Left Outer join CashierTransactions c on d.auto = c.dailyauto and d.CashierAuto = c.auto  " & _
                        " and d.branchcode= c.branchcode and d.trndate = c.trndate left Outer Join Accounts a on d.acno = a.acno  left Outer Join AccountType at on at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & _
                        " Left Outer Join  trnCrossCurrency t On d.auto=t.DailyAuto AND d.TrnDate=t.TrnDate AND d.BranchCode=t.BranchCode " & _
                        " Left Outer Join  TrnCurrencyConversion tcc On d.TrnDate=tCC.TrnDate AND d.BranchCode=tcc.BranchCode and d.tdbatchnumber = tcc.tdbatchnumber " & _
                        " Left outer join users Opr on d.operator = Opr.Code" & _
                        " Left outer join users Auth on d.supervisor = Auth.Code  " & _
                        " where d.trndate ='" & GetDateStringForSQL(StDate, False) & "'" & _
                        "  and d.status  = 0   " & _
                        " and d.TransactionCode = " & pBranchCode & " " & _
                        " and " & GetIsNullForSQL() & "(d.PrintVoucher,0) <> " & PrintVouEnum.Printed & " " & _
                        " and " & GetIsNullForSQL() & "(a.Authorised,0) = 0  and  " & GetIsNullForSQL() & "(d.CurrencyRate,0) = 1   and d.TDBatchNumber in (" & mBatchNumber & ")  " & _
                         mStatus & _
                        "  and d.vouchertype<>1038 and d.acno Not in (select " & GetIsNullForSQL() & "(NostroGLAcno,0) from Currency) and d.acno Not in (select " & GetIsNullForSQL() & "(HOAccountNumber,0) from BranchHOAccounts) "

            ' For cash (PType 1), a row needs a cash transaction type and must either come from
            ' vouchertakenfrom 13 or have Crdr 1 or 4. Any other PType takes transfer types.
            If PType = 1 Then
                SelectSQL = SelectSQL & " and d.Type  in (select code from transactiontype where cash =1)" & _
                                        " and  (d.vouchertakenfrom = 13 or (d.vouchertakenfrom <> 13 and (d.crdr =1 or d.crdr =4))) "
            Else
                SelectSQL = SelectSQL & " and d.Type  in (select code from transactiontype where transfer =1) and (d.vouchertakenfrom <> 13 or (c.optionid in (5,8,12,13) and d.vouchertakenfrom = 13))"
            End If

            ' The second half repeats the same joins for rows whose rate is not 1, with null
            ' counted as 0. It wraps them in a derived table named d so the outer SELECT can
            ' filter on the denomination columns.
            SelectSQL = SelectSQL & _
                                    " union all select    d.TrnDate,d.acno acno,d.Type,d.Name,d.Auto,d.CurrencyAmount,D.Amount," & _
                                    " d.C1000,d.C500,d.C100,d.c50, " & _
                                    " d.c20,d.c10,d.C5,d.c2,d.c1,d.coins,d.C200," & _
                                    " d.Alphacode,d.Particulars,d.BuyingRate,d.sellingrate  ,d.ChequeDate ,d.ChequeNumber ,d.cashierAmount,d.CurrencyRate,d.Crdr,d.EntryTime,d.EntryNode , d.CurrencyCode,d.acCurrencyCode, d.TDBatchNumber TDBatchNumber " & _
                                    mItemsOfSalesLedgerRep & _
                        " ,d.Operator,d.AuthorisedBy,d.cashieroption,d.OperatorName,d.AuthorisedByName,CashierOptionId,tcc_CurrencyRate,tcc_ToCurrencyRate  " & _
                                    " From ( select  Distinct d.TrnDate,d.acno,d.Type,a.Name,d.Auto,d.CurrencyAmount,D.Amount, c.C1000,c.C500,c.C100,c.c50, " & _
                                    " c.c20,c.c10,c.C5,c.c2,c.c1,c.coins,c.C200, at.Alphacode,d.Particulars,t.BuyingRate,t.sellingrate ,d.ChequeDate ,d.ChequeNumber ,c.Amount cashierAmount," & _
                                    "d.CurrencyRate,d.Crdr,d.EntryTime,d.EntryNode ,d.CurrencyCode,a.CurrencyCode acCurrencyCode, d.TDBatchNumber " & _
                                    mItemsOfSalesLedgerRep & _
                       " ,opr.Alphacode Operator,Auth.Alphacode AuthorisedBy,d.cashieroption,opr.name OperatorName,Auth.name AuthorisedByName,c.optionId CashierOptionId,tcc.CurrencyRate tcc_CurrencyRate,tcc.ToCurrencyRate tcc_ToCurrencyRate " & _
                                    " from " & mTransactionTable & " d Left Outer join CashierTransactions c on d.auto = c.dailyauto and d.CashierAuto = c.auto  " & _
                                    " and d.branchcode= c.branchcode and d.trndate = c.trndate left Outer Join Accounts a on d.acno = a.acno  left Outer Join AccountType at on at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & _
                                    " Left Outer Join  trnCrossCurrency t On d.auto=t.DailyAuto AND d.TrnDate=t.TrnDate AND d.BranchCode=t.BranchCode " & _
                                    " Left Outer Join  TrnCurrencyConversion tcc On d.TrnDate=tCC.TrnDate AND d.BranchCode=tcc.BranchCode and d.tdbatchnumber = tcc.tdbatchnumber " & _
                                    " Left outer join users Opr on d.operator = Opr.Code" & _
                                    " Left outer join users Auth on d.supervisor = Auth.Code  " & _
                                    " where d.trndate ='" & GetDateStringForSQL(StDate, False) & "'" & _
                                    "  and d.status  = 0  and d.TransactionCode = " & pBranchCode & "  and " & GetIsNullForSQL() & _
                                    "(d.PrintVoucher,0) <> " & PrintVouEnum.Printed & "    and " & GetIsNullForSQL() & "(a.Authorised,0) = 0 and " & GetIsNullForSQL() & "(d.CurrencyRate,0) <> 1 and d.TDBatchNumber in (" & mBatchNumber & ")  " & _
                                       mStatus & _
                                    "   and d.vouchertype<>1038 and d.acno Not in (select " & GetIsNullForSQL() & "(NostroGLAcno,0) from Currency) and d.acno Not in " & _
                                    "(select " & GetIsNullForSQL() & "(HOAccountNumber,0) from BranchHOAccounts) "

            ' In the cash case, the type, source and Crdr tests are joined by OR here. The closing
            ' ") d" ends the derived table.
            If PType = 1 Then
                SelectSQL = SelectSQL & " and (d.Type  in (select code from transactiontype where cash =1) or d.vouchertakenfrom = 13 or (d.vouchertakenfrom <> 13 and (d.crdr =1 or d.crdr =4))) ) d "
            Else
                ' For transfer, the same type and source test as the first half is used.
                SelectSQL = SelectSQL & " and d.Type  in (select code from transactiontype where transfer =1) and (d.vouchertakenfrom <> 13 or (c.optionid in (5,8,12,13) and d.vouchertakenfrom = 13)) "

                ' Keeps only rows where every denomination column is null, meaning no cashier
                ' denomination breakdown was joined.
                SelectSQL = SelectSQL & " ) d  where " & _
                    " (d.C1000 Is Null and d.C500 Is Null and d.C100 Is Null and d.c50 Is Null and  d.c20  Is Null" & _
                    " and  d.c10 Is Null and d.C5 Is Null and d.c2 Is Null and d.c1 Is Null and d.coins Is Null and d.C200 is null ) "
            End If

            ' This ORDER BY applies to the whole union. It works because both halves expose the
            ' columns TDBatchNumber and acno.
            SelectSQL = SelectSQL & " order by TDBatchNumber,acno "

            dt = OpenDataTable(SelectSQL, "", True)


            Return dt
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with this method's name and the module name.
            Throw LANVOVEXError(ex, "GetCashVoucherPrintWelvariaForBatch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list of whole numbers in invariant form so it can be placed
    ''' straight into an SQL IN clause. For example, " 7, -3" becomes "7,-3".
    ''' </summary>
    Private Function GetVoucherAutoListForSQL(ByVal pValues As String) As String
        Dim mItems As New System.Collections.Generic.List(Of String)
        For Each mItem As String In pValues.Split(","c)
            Dim mValue As Long
            ' Only a leading sign is allowed around the digits. An empty entry, as in "5,,6" or a
            ' trailing comma, fails to parse and raises ArgumentException.
            If Not Long.TryParse(mItem.Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, mValue) Then
                Throw New ArgumentException("The list contains a value that is not a number.", "pValues")
            End If
            mItems.Add(mValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Joins with commas and no spaces. A single value such as "42" comes back as "42".
        Return String.Join(",", mItems)
    End Function


#End Region

End Class
