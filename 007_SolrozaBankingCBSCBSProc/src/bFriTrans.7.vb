' Posts day-end accounting entries through the class's shared transaction fields. Each routine
' sets BranchCode, Acno, Amount, CreditDebit, Particulars and TrnType, and sometimes
' FritransBatch, then calls DailyTransaction. Any field not reassigned carries over into the next
' call. One routine revalues the bullion stock at the working date's rate and splits the
' difference into currency and metal gain or loss. Others net each GL/PL account's movement for
' the day, compute service tax through bChargeCalc and write the tax pieces with
' ApplyServiceTaxLog, which GenerateServiceTaxVouchersNew later posts from dSTaxApplyLog rows
' carrying the same LedgerCode and PLAcNo fields.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bFriTrans
	Inherits BusinessCommon

    ''' <summary>
    ''' Revalues the first bullion stock row for the working date and posts the change as a balanced
    ''' pair of entries. Returning True without posting is the normal outcome whenever setup or data
    ''' is missing, so callers cannot tell "nothing to do" from "posted".
    ''' </summary>
    Public Function GenerateBullionStocksVoucher() As Boolean

        Dim rsStocks As DataTable
        Dim objBullionParameters As bBullionParameters
        Dim objBullionRates As bBullionRates
        Dim objBullionStocks As dBullionStocks
        Dim objDailyTrans As bDailyTransactions
        Dim objCurrency As bCurrency
        Dim rsRow As DataRow
        Dim BookingRate As Decimal
        Dim NotRate As Decimal
        Dim PurchaseRate As Decimal
        Dim CurRate As Decimal
        Dim CMarketValue As Decimal
        Dim Weight As Decimal
        Dim PMarketValue As Decimal
        Dim StockDiffGainLoss As Decimal
        Dim CurrencyDiffGainLoss As Decimal

        Try
            objBullionParameters = New bBullionParameters
            ' Parameter record 1 must exist and all three GL accounts must be non-zero, because
            ' every voucher pair below posts against one of them.
            If objBullionParameters.GetRecord(1) = False Then
                Return True
            Else
                If (objBullionParameters.StockGLAcNo = 0) OrElse (objBullionParameters.BuRateDiffPLAcNo = 0) OrElse (objBullionParameters.CuRateDiffPLAcNo = 0) Then
                    Return True
                End If
            End If
            objBullionRates = New bBullionRates
            ' Without a bullion rate for WorkingDate there is no booking rate to value the stock,
            ' so the routine stops here.
            If objBullionRates.GetRecord(1, WorkingDate, False, 0) = False Then
                Return True
            End If

            objBullionStocks = New dBullionStocks
            rsStocks = objBullionStocks.GetRecord(1, WorkingDate)
            If IsNothing(rsStocks) = True Then
                Return True
            Else
                If rsStocks.Rows.Count = 0 Then
                    Return True
                End If
            End If
            objCurrency = New bCurrency
            ' USD's NotRate serves as the current conversion rate, both for the market value and
            ' for the currency difference.
            objCurrency.GetRecord("USD")

            ' Only the first stock row is revalued; any further rows for the date are saved back
            ' untouched by InsertUpdateRecord.
            rsRow = rsStocks.Rows(0)

            BookingRate = objBullionRates.Rate
            PurchaseRate = rsRow.Item("pRate")
            PurchaseRate = Decimal.Round(PurchaseRate, 2)
            NotRate = objCurrency.NotRate
            CurRate = rsRow.Item("pCuRate")
            CurRate = Decimal.Round(CurRate, 2)
            Weight = rsRow.Item("cWeight")
            ' Market value at today's rates: for example, a BookingRate of 60, a NotRate of 80 and
            ' a Weight of 10 give 48000.00.
            PMarketValue = BookingRate * NotRate * Weight
            PMarketValue = Decimal.Round(PMarketValue, 2)
            ' pAmount is the value already carried for the stock, and it is the base the gain or
            ' loss is measured against.
            CMarketValue = rsRow.Item("pAmount")
            CMarketValue = Decimal.Round(CMarketValue, 2)
            objBullionRates = Nothing
            objCurrency = Nothing
            rsRow.Item("CRate") = BookingRate
            rsRow.Item("CCuRate") = NotRate
            rsRow.Item("CAmount") = PMarketValue
            ' The new rates and amount are saved before the zero-difference check, so the stock
            ' row is updated even when no voucher follows.
            objBullionStocks.InsertUpdateRecord(rsStocks)
            StockDiffGainLoss = PMarketValue - CMarketValue
            StockDiffGainLoss = Decimal.Round(StockDiffGainLoss, 2)
            ' If the total difference is zero, neither the currency part nor the metal part is
            ' posted.
            If StockDiffGainLoss = 0 Then
                Return True
            End If
            ' The currency part is the weight times the rate change: with a Weight of 10, a
            ' NotRate of 80 and a stored rate of 78 it is 800 - 780 = 20.00.
            CurrencyDiffGainLoss = Weight * NotRate - (Weight * CurRate)
            CurrencyDiffGainLoss = Decimal.Round(CurrencyDiffGainLoss, 2)
            ' The currency part is taken out of the total so the two vouchers sum to it: a 3000.00
            ' total less 20.00 leaves 2980.00 as the metal difference.
            StockDiffGainLoss = StockDiffGainLoss - CurrencyDiffGainLoss
            TrnType = 3

            ' Each pair uses one Amount on both legs with opposite codes. Under the crdr < 4 /
            ' crdr > 3 split used in the queries below, 3 falls on the credit side and 6 on the
            ' debit side.
            If CurrencyDiffGainLoss <> 0 Then
                BranchCode = objBullionParameters.BranchCode
                Acno = objBullionParameters.StockGLAcNo
                Amount = Math.Abs(CurrencyDiffGainLoss)
                ' A gain puts code 6 on the stock GL and code 3 on the P&L account; a loss
                ' reverses them, and Math.Abs keeps Amount positive either way.
                If CurrencyDiffGainLoss > 0 Then
                    CreditDebit = 6
                    Particulars = "Gain on currency rate difference"
                Else
                    CreditDebit = 3
                    Particulars = "Loss on currency rate difference"
                End If
                ' This is the first leg on the stock GL; the second leg reuses BranchCode, Amount,
                ' TrnType and Particulars from here.
                DailyTransaction()
                Acno = objBullionParameters.CuRateDiffPLAcNo
                ' Flipping 6 to 3 or 3 to 6 gives the balancing side for the currency-difference
                ' P&L account.
                CreditDebit = IIf(CreditDebit = 6, 3, 6)
                DailyTransaction()
            End If

            ' This second pair is built the same way but uses the reduced metal difference against
            ' BuRateDiffPLAcNo. It is skipped when the currency part took up the whole total.
            If StockDiffGainLoss <> 0 Then
                BranchCode = objBullionParameters.BranchCode
                Acno = objBullionParameters.StockGLAcNo
                Amount = Math.Abs(StockDiffGainLoss)
                If StockDiffGainLoss > 0 Then
                    CreditDebit = 6
                    Particulars = "Gain on gold rate difference"
                Else
                    CreditDebit = 3
                    Particulars = "Loss on gold rate difference"
                End If
                DailyTransaction()
                BranchCode = objBullionParameters.BranchCode
                Acno = objBullionParameters.BuRateDiffPLAcNo
                CreditDebit = IIf(CreditDebit = 6, 3, 6)
                DailyTransaction()
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateBullionStocksVoucher", g_modName)

        Finally
            objBullionStocks = Nothing
            objBullionRates = Nothing
            objCurrency = Nothing
            rsMain = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Writes service-tax log rows for each service-tax-applicable PL account (actype 2) whose net
    ''' movement for the day is positive.
    ''' </summary>
    Public Function CreateStaxApplyLogForDirectPLVoucher(ByVal mEntryNode As Integer, ByVal mEntryOpr As Integer) As Boolean
        Try
            Dim rsService As New DataTable
            Dim ServiceTaxamount As Decimal = 0
            
            Dim ServiceTaxVoucherInfo As Object = Nothing
            Dim objSt As New bChargeCalc
            Dim rsPLVouchers As DataTable
            Dim SqlStr As String
            Dim objDailyTrans As New dDailytransactions
            Dim rsRow As DataRow
            Dim BranchCode As Integer
            Dim objStax As STaxPatterns



            ' The inner union sums credit codes (crdr < 4) and debit codes (crdr > 3) of live
            ' entries (status 0, type < 21) per account, date and branch, and the outer query nets
            ' them. For example, credits of 500 and 300 against a debit of 200 give an Amount of
            ' 600, with Auto set to the highest entry number. Accounts already in staxapplylog for
            ' WorkingDate are excluded, so a rerun does not log them twice.
            SqlStr = "select d.*,g.STaxApplicable ,g.StaxPattern from " & _
                               "   (select max(a.auto) as Auto,a.branchcode,a.TrnDate, a.acno,sum(a.totalCr)-sum(a.totalDr) as Amount from  " & _
                               " (select  g.Acno,d.Branchcode, TrnDate,max(d.Auto) as Auto,sum(amount) as TotalCr,0 as totalDr from dailytransactions d,glpl g where d.acno=g.acno and " & _
                               objDailyTrans.GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr < 4 and d.type <21 and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') group by g.acno,TrnDate,d.branchcode  " & _
                               " union all select g.acno,d.branchcode,TrnDate,max(d.Auto) as Auto,0 as totalCr,sum(amount) as TotalDr from dailytransactions d,glpl g where d.acno=g.acno and " & _
                               objDailyTrans.GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr > 3 and d.type <21 and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') group by g.acno,TrnDate,d.branchcode) a  group by a.acno,a.TrnDate,a.branchcode ) d,  glpl g,accounts a where a.acno=d.acno and a.acno=g.acno and a.status <> 9 and a.basetype = 1  and a.actype = 2  and " & _
                               objDailyTrans.GetIsNullForSQL() & "(g.STaxApplicable,0)=1  " & _
                                " and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "') "
            ' Each row carries the net Amount, the last Auto and the account's STaxPattern, which
            ' is used to choose the tax pattern.
            rsPLVouchers = objDailyTrans.OpenDataTable(SqlStr, rsPLVouchers, "", True)
            With rsPLVouchers

                For Each rsRow In rsPLVouchers.Rows

                    ' Rows whose net movement is zero or a debit are skipped.
                    If rsRow("Amount") > 0 Then
                        BranchCode = rsRow("BranchCode")
                        objStax = New STaxPatterns
                        ' Accounts whose pattern number cannot be loaded get no log row.
                        If objStax.GetRecord(Val(rsRow("STaxPattern"))) = True Then
                            ' The computed tax amount is not used here; what matters is
                            ' ServiceTaxVoucherInfo, which is passed on to ApplyServiceTaxLog
                            ' next. The last argument is True here but False in the GL variant.
                            ServiceTaxamount = objSt.GetServicetaxNew(objStax.TaxCode, objStax.PatternCode, rsRow("AcNo"), WorkingDate, rsRow("Amount"), ServiceTaxVoucherInfo, False, 0, False, 0, True)
                            ApplyServiceTaxLog(rsRow("BranchCode"), rsRow("TrnDate"), rsRow("Auto"), rsRow("Amount"), rsRow("AcNo"), mEntryNode, Now, mEntryOpr, ServiceTaxVoucherInfo)
                        End If
                        objStax = Nothing
                    End If
                Next rsRow
            End With
            rsService = Nothing
            

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateServiceTaxVouchers", "BusinessCommon")

        End Try
    End Function

    ''' <summary>
    ''' Turns the packed voucher string into one staxapplylog insert per tax component. Every insert
    ''' shares the branch, date, reference Auto, amount and party account passed in.
    ''' </summary>
    Public Function ApplyServiceTaxLog(ByVal mvarBrCode As Integer, ByVal mTrnDAte As Object, ByVal mvarAuto As Integer, ByVal mvarAmount As Decimal, ByVal mvarAcno As Double, ByVal mvarEntryNode As Integer, ByVal mvarEntryTime As Object, ByVal mvarOperator As Integer, ByVal ServiceTaxVoucherInfo As Object) As Boolean
        Dim i As Short
        Dim K As Short = 0
        Dim sInfo As Object
        Dim sVouchers As Object
        Dim objSTaxApplyLog As bSTaxApplyLog
        Dim objdSTaxApplyLog As dSTaxApplyLog
        Try
            objSTaxApplyLog = New bSTaxApplyLog
            ' An empty or blank string means no tax components, which counts as success with
            ' nothing written.
            If String.IsNullOrEmpty(ServiceTaxVoucherInfo) OrElse ServiceTaxVoucherInfo.Trim.Length = 0 Then
                Return True
            End If
            sVouchers = Split(ServiceTaxVoucherInfo, "|")
            ' Looping to UBound - 1 skips the last piece, so a string such as "a^b^c^d^e^f|" with
            ' a trailing "|" splits into two pieces and inserts exactly one row.
            For i = 0 To UBound(sVouchers) - 1 Step 1
                ' Each piece needs six "^"-separated fields in this order: charges type, pattern,
                ' tax code, charges, ledger code and P&L account. A shorter piece raises an index
                ' error, which is rethrown.
                sInfo = Split(sVouchers(i), "^")
                With objSTaxApplyLog
                    .BranchCode = mvarBrCode
                    .RefDate = mTrnDAte
                    .RefNo = mvarAuto
                    .Amount = mvarAmount
                    .ChargesType = Val(sInfo(0))
                    .PatternNo = Val(sInfo(1))
                    .TaxCode = Val(sInfo(2))
                    .Charges = sInfo(3)
                    .LedgerCode = Val(sInfo(4))
                    .PLAcNo = Val(sInfo(5))
                    .PartyAcno = mvarAcno
                    .TerminalID = mvarEntryNode
                    .OprRunDate = mvarEntryTime
                    .OprUserId = mvarOperator
                    ' The same log object is reused, so each assignment above overwrites the
                    ' previous component's values before each insert.
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            Next
            objdSTaxApplyLog = Nothing
            objSTaxApplyLog = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts one Service Tax Charges entry per qualifying log row for WorkingDate, then marks those
    ''' rows as generated. It has no declared type and always returns Nothing.
    ''' </summary>
    Public Function GenerateServiceTaxVouchersNew()

        Dim objSTaxApplyLog As New dSTaxApplyLog
        Dim rsDTrans As New DataTable
        Dim rsRow As DataRow
        Dim CommAcNo As Double
        Dim SrvAcNo As Double
        Dim TrnAmount As Decimal
        Dim rsServiceTaxes As DataTable
        Dim TrnBranchCode As Integer
        Dim TrnFritransBatch As Integer
        Dim rsScroll As DataTable
        Try


            ' The caller's batch number is saved so it can be restored after each row, because a
            ' row may switch to the original entry's batch.
            TrnFritransBatch = FritransBatch
            objSTaxApplyLog = New dSTaxApplyLog

            ' Before rows are read, deleted daily vouchers are flagged and P&L Auto numbers are
            ' filled into the log, so the query below works on current data.
            objSTaxApplyLog.MarkDelStatusForDeletedVchInDaily(0, WorkingDate)
            objSTaxApplyLog.MarkPLAutoInStaxLog()

            rsDTrans = objSTaxApplyLog.GetRsForDayEndVoucherGenerationNew(0, WorkingDate, True)
            If Not IsNothing(rsDTrans) Then
                If rsDTrans.Rows.Count > 0 Then
                    objDaily = New bDailyTransactions
                    ' The transaction fields are reset once before the loop; after that, each
                    ' posting assigns only the fields it needs.
                    TrnFieldINI()
                    FriTrnID = 99
                    FriTransTable = False

                    For Each rsRow In rsDTrans.Rows
                        FritransBatch = TrnFritransBatch
                        TrnBranchCode = rsRow("BranchCode")
                        ' A null LedgerCode or PLAcNo becomes 0, which fails the check below, so
                        ' that row is not posted.
                        CommAcNo = IIf(IsDBNull(rsRow("LedgerCode")), 0, rsRow("LedgerCode"))
                        SrvAcNo = IIf(IsDBNull(rsRow("PLAcNo")), 0, rsRow("PLAcNo"))
                        TrnAmount = rsRow("totchg")

                        ' The row is posted only when both accounts and the total charge are
                        ' positive. Other rows are still covered by MarkStatusVoucherGenerated
                        ' after the loop.
                        If CommAcNo > 0 And SrvAcNo > 0 And TrnAmount > 0 Then
                            objSTaxApplyLog.UpdateDailyTransactionForServiceTaxCharges(TrnBranchCode, SrvAcNo, WorkingDate, rsRow("RefNo"))
                            ' New code to get batch and Crdr for Servicecc Tax posting

                            rsScroll = objSTaxApplyLog.GetScrollidAndTDBatchByRefNo(TrnBranchCode, rsRow("Auto"), WorkingDate)
                            ' Type 3 is the default. When the original entry is found, its batch
                            ' and CrDr are used, and CrDr 1 switches the type to 1.
                            TrnType = 3
                            If rsScroll.Rows.Count > 0 Then
                                FritransBatch = rsScroll.Rows(0)("TDBatchNumber")
                                CreditDebit = rsScroll.Rows(0)("CrDr")
                                If CreditDebit = 1 Then
                                    TrnType = 1
                                End If
                            End If
                            BranchCode = TrnBranchCode
                            ' Format makes the amount a two-decimal string, so 12.3 becomes
                            ' "12.30" before it is assigned to Amount.
                            Amount = Format(TrnAmount, "0.00")
                            Particulars = "Service Tax Charges"
                            Acno = CommAcNo
                            ' Only the LedgerCode account gets an entry here; SrvAcNo is used only
                            ' in the daily-transaction update above.
                            DailyTransaction()
                        End If
                        ' Restoring the batch stops one row's batch from leaking into the next row
                        ' or into later callers.
                        FritransBatch = TrnFritransBatch
                    Next
                    objSTaxApplyLog.MarkStatusVoucherGenerated(0, WorkingDate, True)
                    FritransBatch = TrnFritransBatch
                End If
            End If
            objSTaxApplyLog = Nothing
            rsDTrans = Nothing
            rsScroll = Nothing
            GenerateServiceTaxVouchersNew = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateServiceTaxVouchersNew", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Does the same work as the PL variant for GL accounts (actype 1) that allow charges and carry
    ''' service tax, but measures the branch balance instead of just the day's movement.
    ''' </summary>
    Public Function CreateStaxApplyLogForDirectGLVoucher(ByVal mEntryNode As Integer, ByVal mEntryOpr As Integer) As Boolean
        Try
            Dim rsService As New DataTable
            Dim ServiceTaxamount As Decimal = 0

            Dim ServiceTaxVoucherInfo As Object = Nothing
            Dim objSt As New bChargeCalc
            Dim rsPLVouchers As DataTable
            Dim SqlStr As String
            Dim objDailyTrans As New dDailytransactions
            Dim rsRow As DataRow
            Dim BranchCode As Integer
            Dim objStax As STaxPatterns


            ' The amount is the BranchGLPL opening balance plus the day's net credit. For example,
            ' an opening balance of 1000 and a net debit of 200 give 800, which is logged. A null
            ' StaxPattern becomes 0.
            SqlStr = "select d.Auto,D.BranchCode,D.Trndate,D.Acno," & _
            objDailyTrans.GetIsNullForSQL() & "(B.Openingbalance,0) + " & objDailyTrans.GetIsNullForSQL() & "(D.Amount,0) as Amount,g.STaxApplicable ," & _
            objDailyTrans.GetIsNullForSQL() & "(g.StaxPattern,0) as StaxPattern from " & _
                            "   (select max(a.auto) as Auto,a.branchcode,a.TrnDate, a.acno,sum(a.totalCr)-sum(a.totalDr) as Amount from  " & _
                            " (select  g.Acno,d.Branchcode, TrnDate,max(d.Auto) as Auto,sum(amount) as TotalCr,0 as totalDr from dailytransactions d,glpl g where d.acno=g.acno and " & _
                            objDailyTrans.GetIsNullForSQL() & "(g.Allowcharges,0)=1 and " & objDailyTrans.GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr < 4 and d.type <21 and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & _
                            WorkingDate.ToString(SQLDATEFORMAT(False)) & "') group by g.acno,TrnDate,d.branchcode  " & _
                            " union all select g.acno,d.branchcode,TrnDate,max(d.Auto) as Auto,0 as totalCr,sum(amount) as TotalDr from dailytransactions d,glpl g where d.acno=g.acno and " & _
                            objDailyTrans.GetIsNullForSQL() & "(g.Allowcharges,0)=1 and " & objDailyTrans.GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr > 3 and d.type <21  and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & _
                            WorkingDate.ToString(SQLDATEFORMAT(False)) & "') group " & _
                            "by g.acno,TrnDate,d.branchcode) a  group by a.acno,a.TrnDate,a.branchcode ) d,  " & _
                            "glpl g,accounts a,BranchGLPL b where a.acno=d.acno and a.acno=g.acno " & _
                            " and b.branchcode =d.branchcode and b.acno=d.acno  and a.status <> 9 " & _
                            " and a.actype = 1 and a.basetype = 1  and " & _
                            objDailyTrans.GetIsNullForSQL() & "(g.Allowcharges,0)=1  and " & _
                            objDailyTrans.GetIsNullForSQL() & "(g.STaxApplicable,0)=1  and d.Acno not" & _
                            " in(select PartyAcNo from staxapplylog where refdate ='" & _
                            objDailyTrans.GetDateStringForSQL(WorkingDate, False) & "') "

            rsPLVouchers = objDailyTrans.OpenDataTable(SqlStr, rsPLVouchers, "", True)
            With rsPLVouchers

                For Each rsRow In rsPLVouchers.Rows

                    ' Only a positive combined balance is taxed, so a debit balance is skipped
                    ' even when the day's movement is a credit.
                    If rsRow("Amount") > 0 Then
                        BranchCode = rsRow("BranchCode")
                        objStax = New STaxPatterns
                        If objStax.GetRecord(Val(rsRow("StaxPattern"))) = True Then
                            ' The final False is the only argument that differs from the PL
                            ' variant's GetServicetaxNew call.
                            ServiceTaxamount = objSt.GetServicetaxNew(objStax.TaxCode, objStax.PatternCode, _
                                                                      rsRow("AcNo"), WorkingDate, rsRow("Amount"), _
                                                                      ServiceTaxVoucherInfo, False, 0, False, 0, False)
                            ApplyServiceTaxLog(rsRow("BranchCode"), rsRow("TrnDate"), rsRow("Auto"), rsRow("Amount"), rsRow("AcNo"), mEntryNode, Now, mEntryOpr, ServiceTaxVoucherInfo)
                        End If
                        objStax = Nothing
                    End If
                Next rsRow
            End With
            rsService = Nothing


            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateStaxApplyLogForDirectGLVoucher", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Moves each charges-allowed account's positive branch balance into its ChargesPlAc with a
    ''' balanced pair of entries.
    ''' </summary>
    Public Function GenerateChargesPLVoucherToPLAc(ByVal mEntryNode As Integer, ByVal mEntryOpr As Integer) As Boolean
        Try
            Dim rsService As New DataTable
            Dim objSt As New bChargeCalc
            Dim rsPLVouchers As DataTable
            Dim SqlStr As String
            Dim objDailyTrans As New dDailytransactions
            Dim ChrgeAcNo As Double
            Dim PartyAcNo As Double
            Dim rsRow As DataRow
            Dim TrnBranchCode As Integer
            Dim TrnAmount As Decimal
            ' This query has no TrnDate grouping and no WorkingDate filter, so Amount is the
            ' opening balance plus all live net movement per account and branch, with no
            ' staxapplylog exclusion.
            SqlStr = "select d.Auto,D.BranchCode,D.Acno," & _
            objDailyTrans.GetIsNullForSQL() & "(B.Openingbalance,0) + " & objDailyTrans.GetIsNullForSQL() & "(D.Amount,0) as Amount,a.name,g.ChargesPlAc from" & _
               "   (select max(a.auto) as Auto,a.branchcode, a.acno,sum(a.totalCr)-sum(a.totalDr) as Amount from " & _
               " (select  g.Acno,d.Branchcode, max(d.Auto) as Auto,sum(amount) as TotalCr,0 as totalDr from dailytransactions d,glpl g " & _
                " where(d.acno = g.acno And " & objDailyTrans.GetIsNullForSQL() & "(g.Allowcharges, 0) = 1) " & _
               " and d.status = 0 and d.crdr < 4 and d.type <21 " & _
               " group by g.acno,d.branchcode  union all select g.acno,d.branchcode,max(d.Auto) as Auto,0 as totalCr,sum(amount) as TotalDr " & _
               " from dailytransactions d,glpl g where d.acno=g.acno and " & objDailyTrans.GetIsNullForSQL() & _
               "(g.Allowcharges,0)=1 and d.status = 0 and d.crdr > 3   and d.type <21  group " & _
               "by g.acno,d.branchcode) a group by a.acno,a.branchcode ) d,  glpl g,accounts a , BranchGLPL B " & _
               " where a.acno=d.acno and a.acno = g.acno  and b.acno = d.acno" & _
               " and b.branchcode = d.branchcode  and a.status <> 9  and a.basetype = 1 " & _
               " and Allowcharges = 1 "


            rsPLVouchers = objDailyTrans.OpenDataTable(SqlStr, rsPLVouchers, "", True)


            With rsPLVouchers

                For Each rsRow In rsPLVouchers.Rows

                    If rsRow("Amount") > 0 Then
                        TrnBranchCode = rsRow("BranchCode")
                        ' Both fields are reset on every row before the guard, so they are set
                        ' even for rows that are not posted.
                        FriTrnID = 99
                        FriTransTable = False
                        TrnBranchCode = rsRow("BranchCode")
                        PartyAcNo = IIf(IsDBNull(rsRow("AcNo")), 0, rsRow("AcNo"))
                        ChrgeAcNo = IIf(IsDBNull(rsRow("ChargesPLAc")), 0, rsRow("ChargesPLAc"))
                        TrnAmount = rsRow("Amount")

                        ' A null party account or charges account reads as 0 and skips the row.
                        If PartyAcNo > 0 And ChrgeAcNo > 0 And TrnAmount > 0 Then
                            BranchCode = TrnBranchCode
                            Acno = PartyAcNo
                            TrnType = 3
                            ' Code 6 takes the balance off the party account, then code 3 puts the
                            ' same Amount, type and Particulars on the charges P&L account.
                            CreditDebit = 6
                            Amount = Format(TrnAmount, "0.00")
                            Particulars = "Chrges Amount For " & rsRow("Name")
                            DailyTransaction()
                            Acno = ChrgeAcNo
                            CreditDebit = 3
                            DailyTransaction()
                        End If
                    End If
                Next rsRow
            End With
            rsService = Nothing


            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateChargesPLVoucherToPLAc", g_modName)

        End Try
    End Function

End Class
