' Builds one SQL statement for fixed-deposit interest TDS certificate data, runs it through
' OpenDataTable and returns the resulting DataTable. When Ind is 1, it sums interest credits of
' transaction types 21 and 26 (excluding voucher type 75) per account and deposit from the
' transaction tables, and some branches subtract debits whose particulars contain 'Int Rev to PL'.
' Any other Ind reads unreversed, unauthorised rows from tdsmaster. For customer-wise runs with
' Ind 1, the matching transactions are first copied into a temporary table through ExecuteQuery,
' and the report query then reads that table, so the copy must run before the report statement is
' built. The second digit of closeInd chooses between per-deposit totals (1) and per-date rows
' (2).
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Partial Public Class dPRTProcess
    Inherits clsCommon
#Region "FD Interest Tax Deducted Report"

    ''' <summary>
    ''' FD Interest TDS Income Tax Data
    ''' </summary>
    ''' <param name="Ind">1 For Interest Paid and Accrued TDS, 2 for Interest Pending TDS</param>
    ''' <param name="StAcno">Account No Range Starting</param>
    ''' <param name="EnAcno">Account No Range Ending</param>
    ''' <param name="StDate">Date Range Starting</param>
    ''' <param name="Endate">Date Range Ending</param>
    ''' <returns></returns>

    Public Function FDIntTDSCertiRS(ByVal Ind As Short, ByVal closeInd As Short, ByVal StAcno As Double,
    ByVal EnAcno As Double, ByVal StDate As Object, ByVal Endate As Object, ByVal mBankNature As BankNatureEnum, Optional ByVal mCustWise As Boolean = False, Optional ByVal mBranchCode As Integer = 9999, Optional ByVal stDepNo As Integer = 0, Optional enDepNo As Integer = 0) As DataTable
        ' The builder holds two statements in turn: first the temporary-table statement for
        ' customer-wise runs, then, after it is cleared, the report query that is finally opened.
        Dim TS As StringBuilder = New StringBuilder
        Try
            Dim TblName As String = String.Empty
            Dim tmpStr As String
            Dim acno As String
            TS.Length = 0
            tmpStr = ""
            acno = ""
            Dim ci As System.Globalization.CultureInfo
            ci = System.Threading.Thread.CurrentThread.CurrentUICulture
            tmpStr = ci.TextInfo.CultureName
            ci = Nothing

            ' depNoStr is written against the alias "dm" and is rewritten for each subquery's
            ' alias with Replace. For example, stDepNo 5 and enDepNo 12 give " and
            ' dm.depositnumber between 5 and 12", which becomes " and m.depositnumber between 5
            ' and 12" for alias m. When enDepNo is 0 or negative the string stays empty, every
            ' Replace of it yields empty, no deposit filter is added and stDepNo is ignored.
            Dim depNoStr As String = ""
            If enDepNo > 0 Then
                depNoStr = " and dm.depositnumber between " & stDepNo & " and " & enDepNo
            End If

            ' Any Ind other than 1 takes the tdsmaster branch below, not only 2.
            If Ind = 1 Then


                ' In customer-wise mode, StAcno and EnAcno are matched against a.customernumber
                ' rather than an account number. The qualifying interest rows are stored in
                ' TblName for the report queries further down to aggregate.
                If mCustWise = True Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' The name is the current time as "hhmmss" (12-hour clock) plus Int(Rnd()
                        ' * 1000), which ranges from 0 to 999. For example, 03:04:05 with Rnd
                        ' 0.4567 gives "TmpFDTDSCerti030405456". On Oracle the table is an
                        ' ordinary table, so any existing table with that name is dropped first.
                        TblName = "TmpFDTDSCerti" & (Now.ToString("hhmmss") & (Int(Rnd() * 1000)))
                        DropTableExist(TblName, True)
                    Else
                        ' The "#" prefix makes SQL Server create a temporary table.
                        TblName = "#TmpFDTDSCerti" & (Now.ToString("hhmmss") & (Int(Rnd() * 1000)))
                    End If
                    ' SQL Server creates the table with SELECT ... INTO. Every other database
                    ' type, Oracle included, uses CREATE TABLE ... AS SELECT, so the column list
                    ' must stay the same in both forms.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        TS.Append(" select m.acno,m.depositnumber,m.amount,m.crdr,m.Particulars,m.trndate into " & TblName & " from monthlytransactions m, Accounts A, AccountType at ")
                    Else
                        TS.Append(" Create Table " & TblName & " as select m.acno,m.depositnumber,m.amount,m.crdr,m.Particulars,m.trndate from monthlytransactions m, Accounts A, AccountType at ")
                    End If
                    '*****Interest Paid or Closed in Existing Trnsactions
                    TS.Append(" where m.acno=a.acno and m.auto > 0 and a.actype=at.code and a.currencycode=at.currencycode and at.basetype=6 and at.schemenature='F' ")
                    ' For bank nature 11 no branch condition is added. Otherwise the transaction's
                    ' branch must equal the account's branch, and the rows are limited to
                    ' mBranchCode unless it equals HOBRANCHCODE. The default of 9999 is compared
                    ' like any other code.
                    If getBankNature() <> 11 Then TS.Append(" and m.branchcode=a.branchcode " & IIf(mBranchCode <> HOBRANCHCODE, " and a.branchcode = " & mBranchCode, ""))
                    ' GetIsNullForSQL supplies the function name placed before "(a.status,0)", so
                    ' a null account status is treated as 0. Accounts with status 9 are excluded,
                    ' and only rows with a positive DepositNumber are kept.
                    TS.Append(" and  " & GetIsNullForSQL() & " (a.status,0) <> 9 and m.DepositNumber > 0 " &
                                " and a.customernumber  between " & StAcno & " and " & EnAcno)
                    If enDepNo > 0 Then
                        TS.Append(Replace(depNoStr, "dm.", "m."))
                    End If

                    ' Only rows with status 0 or null and authorised = 1 qualify. CDate converts
                    ' StDate and Endate, and each is formatted with SQLDATEFORMAT(False) and
                    ' written as a quoted literal. A value CDate cannot convert throws before any
                    ' SQL runs.
                    TS.Append(" and (m.status=0 or m.status is null) and m.authorised=1 " & _
                                " and m.trndate between  '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "'  ")
                    TS.Append(" and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")

                    TS.Append(" Union ")
                    TS.Append(" select m.acno,m.depositnumber,m.amount,m.crdr,m.Particulars,m.trndate from monthlytransactions m, Accounts A, AccountType at ")
                    TS.Append(" where m.acno=a.acno  and m.auto > 0 and a.actype=at.code and a.currencycode=at.currencycode and at.basetype=6 and at.schemenature='F' ")

                    If getBankNature() <> 11 Then TS.Append(IIf(mBranchCode <> HOBRANCHCODE, " and a.branchcode = " & mBranchCode, "") & " and m.branchcode=a.branchcode ")
                    TS.Append(" and  " & GetIsNullForSQL() & " (a.status,0) <> 9 and m.DepositNumber > 0 " &
                                " and a.customernumber  between " & StAcno & " and " & EnAcno)
                    If enDepNo > 0 Then
                        TS.Append(Replace(depNoStr, "dm.", "m."))
                    End If

                    TS.Append(" and (m.status=0 or m.status is null) and m.authorised=1 " & _
                                " and m.trndate between  '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "'  ")
                    TS.Append(" and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")
                    ' The temporary table has to exist before the report query reads it, so it is
                    ' created here, ahead of building that query. The second argument differs only
                    ' by database type, and 180 is passed as the third.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ExecuteQuery(TS.ToString, True, 180)
                    Else
                        ExecuteQuery(TS.ToString, False, 180)
                    End If

                End If

                ' closeInd is read as decimal digits. The first digit sets the closing filter and
                ' the second sets the report shape. For example, 11 gives 1 and 1, and 12 gives 1
                ' and 2. A single-digit value such as 1 leaves Mid(...,2,1) empty, CShort("")
                ' throws, and the error reaches the Catch block.
                Dim lintClosingInd As Short = CShort(Mid(CStr(closeInd), 1, 1))
                ' A second digit other than 1 or 2 matches neither branch below, so the builder
                ' stays empty and an empty statement is passed to OpenDataTable.
                Dim lintClosedAcnoInd As Short = CShort(Mid(CStr(closeInd), 2, 1))

                ' Clears the temporary-table statement so the report query starts from an empty
                ' builder.
                TS.Length = 0
                '*Closed Acno Included as "1"
                If lintClosedAcnoInd = 1 Then

                    ' The co-operative bank form inner-joins InterestPaymentDetail with f.intmat =
                    ' 0 and returns f.PayToAcno. Deposits without such a row are dropped. The
                    ' other forms return a constant 0 as PayToAcno.
                    If mBankNature = BankNatureEnum.CoOperativeBank Then
                        TS.Append("select a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,")
                        TS.Append(" d.rescity,d.respin,d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3,")
                        TS.Append(" d.contactCity,d.contactPin,")
                        TS.Append(" e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber,")
                        TS.Append(" e.interestrate,e.PREMATURERATE, e.interestAmount,e.perioddays,e.periodmonth,e.depositnumber,Null as trndate,")
                        TS.Append(" e.interestfrequency,e.intfrequency,e.interestpaid, c.CurrencyCode,b.intamount,(case when f.IntMat = 0 then  f.PayToAcno else 0 end) as PayToAcno, ")
                        TS.Append(" e.ClosingDate as DepClosingDate, d.MemberNo, d.ITCode, (Select Max(Descr) From IncomeTax where Code=d.ITCode) as ITDesc ")
                        TS.Append(" from accounttype a,accounts c,customer d,DepositMaster e, InterestPaymentDetail f,")

                        ' Subquery b adds up every qualifying interest amount per account and
                        ' deposit over the date range. Here the range applies to m.acno, not to
                        ' customer numbers, and only rows with crdr below 4 count.
                        TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount from")
                        TS.Append(" monthlytransactions m where " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 ")
                        TS.Append(" and m.acno between " & StAcno & " and " & EnAcno & " and m.trndate between  " & " '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "'")
                        TS.Append(Replace(depNoStr, "dm", "m"))
                        TS.Append(" and m.crdr<4 and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")
                        TS.Append(" group by m.acno,m.depositnumber) b")

                        TS.Append(" Where b.AcNo = c.AcNo and UPPER(c.currencycode) = UPPER(a.currencycode) And c.CustomerNumber = d.Code And b.AcNo = e.AcNo")
                        TS.Append(" and e.acno=c.acno and e.scheme=a.code and e.acno=b.acno and b.acno=c.acno")
                        TS.Append(" and c.actype=a.code and a.code=c.actype and e.DepositNumber = b.DepositNumber and f.intmat = 0  and c.acno = f.acno and f.DepositNumber = e.DepositNumber")
                        TS.Append(Replace(depNoStr, "dm", "e"))

                        ' When the first closeInd digit is 1, this form also requires f.status = 1
                        ' and a deposit status other than 9, with null treated as 0.
                        If lintClosingInd = 1 Then TS.Append(" and f.status = 1 and " & GetIsNullForSQL() & "(e.status,0)<>9")

                        ' This form always reads monthlytransactions, so the whole statement built
                        ' so far is copied with that table name replaced by Dailytransactions and
                        ' joined by UNION. UNION also drops rows that are identical across both
                        ' halves. Oracle orders by the result column names because the ORDER BY
                        ' follows a compound query, while other databases use the qualified names
                        ' c.acno and e.depositnumber.
                        If TS.ToString.Contains("monthlytransactions") Then
                            TS.Append(" Union " & TS.ToString.Replace("monthlytransactions", "Dailytransactions"))
                            If DBType = DataBaseTypeEnum.Oracle Then
                                TS.Append(" order by acno,depositnumber ")
                            Else
                                TS.Append(" order by c.acno,e.depositnumber ")
                            End If
                        Else
                            TS.Append(" order by b.acno,b.depositnumber ")
                        End If

                    Else
                        ' This is the non-co-operative, account-range form, which reads the
                        ' transaction tables directly.
                        If mCustWise = False Then


                            TS.Append("select a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,")
                            TS.Append(" d.rescity,d.respin,d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3,")
                            TS.Append(" d.contactCity,d.contactPin,")
                            TS.Append(" e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber,")
                            TS.Append(" e.interestrate,e.PREMATURERATE,e.interestAmount,e.perioddays,e.periodmonth,e.depositnumber,Null as trndate,")
                            TS.Append(" e.interestfrequency,e.intfrequency,e.interestpaid, c.CurrencyCode,b.intamount, 0 as PayToAcno, ")
                            TS.Append(" e.ClosingDate as DepClosingDate, d.MemberNo, d.ITCode, (Select Max(Descr) From IncomeTax where Code=d.ITCode) as ITDesc ")
                            TS.Append(" from accounttype a,accounts c,customer d,DepositMaster e,")

                            ' IntAmount is the credit total minus the 'Int Rev to PL' debit total.
                            ' For example, credits of 1,200 and reversal debits of 200 give 1,000.
                            ' When a deposit has no reversal row, the left outer join leaves
                            ' y.intrevamount null, it is replaced by 0, and the result is 1,200.
                            TS.Append(" (select x.acno,x.depositnumber,x.intamount-" & GetIsNullForSQL() & "(y.intrevamount,0) as IntAmount from ")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount from ")
                            TS.Append(" monthlytransactions m where " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 ")
                            TS.Append(" and m.acno between " & StAcno & " and " & EnAcno)
                            TS.Append(" and m.trndate between  '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "' ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" and m.crdr<4 and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")
                            ' x sums the rows with crdr below 4 per account and deposit. Its date
                            ' range, status and type filters are repeated in y so that both totals
                            ' cover the same rows.
                            TS.Append(" group by m.acno,m.depositnumber ) x left outer join ")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intRevamount from ")
                            TS.Append(" monthlytransactions m where " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 ")
                            TS.Append(" and m.acno between " & StAcno & " and " & EnAcno)
                            TS.Append(" and m.trndate between   '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "' ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            ' y keeps only rows with crdr above 3 whose particulars contain 'Int
                            ' Rev to PL'. These are the amounts subtracted from x.
                            TS.Append(" and m.crdr>3 and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")
                            TS.Append(" and particulars like '%Int Rev to PL%' ")
                            TS.Append(" group by m.acno,m.depositnumber) y ")

                            TS.Append(" on x.acno = y.acno and x.depositnumber =y.depositnumber) b")

                            TS.Append(" Where b.AcNo = c.AcNo and UPPER(c.currencycode) = UPPER(a.currencycode) And c.CustomerNumber = d.Code And b.AcNo = e.AcNo")
                            TS.Append(" and e.acno=c.acno and e.scheme=a.code and e.acno=b.acno and b.acno=c.acno")
                            TS.Append(" and c.actype=a.code and a.code=c.actype and e.DepositNumber = b.DepositNumber ")
                            TS.Append(Replace(depNoStr, "dm", "e"))
                        Else
                            ' The customer-wise form reads the temporary table, whose rows were
                            ' already limited by date, status, type, branch and customer range
                            ' when it was filled. Only the crdr split and the deposit-number range
                            ' are applied again here.
                            TS.Append("select a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,")
                            TS.Append(" d.rescity,d.respin,d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3,")
                            TS.Append(" d.contactCity,d.contactPin,")
                            TS.Append(" e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber,")
                            TS.Append(" e.interestrate,e.PREMATURERATE,e.interestAmount,e.perioddays,e.periodmonth,e.depositnumber,Null as trndate,")
                            TS.Append(" e.interestfrequency,e.intfrequency,e.interestpaid, c.CurrencyCode,b.intamount, 0 as PayToAcno, ")
                            TS.Append(" e.ClosingDate as DepClosingDate, d.MemberNo, d.ITCode, (Select Max(Descr) From IncomeTax where Code=d.ITCode) as ITDesc ")
                            TS.Append(" from accounttype a,accounts c,customer d,DepositMaster e,")

                            TS.Append(" (select x.acno,x.depositnumber,x.intamount-" & GetIsNullForSQL() & "(y.intrevamount,0) as IntAmount from ")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount from ")
                            ' TblName is set only when mCustWise is True, which is exactly when
                            ' this branch runs, so the table created earlier in the same call is
                            ' the one read.
                            TS.Append("  " & TblName & "  m where  ")
                            TS.Append("  m.crdr<4 ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" group by m.acno,m.depositnumber ) x left outer join ")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intRevamount from ")
                            TS.Append(" " & TblName & "  m where ")
                            TS.Append(" m.crdr>3 ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" and m.particulars like '%Int Rev to PL%' ")
                            TS.Append(" group by m.acno,m.depositnumber) y")

                            TS.Append(" on x.acno = y.acno and x.depositnumber =y.depositnumber) b")

                            TS.Append(" Where b.AcNo = c.AcNo and UPPER(c.currencycode) = UPPER(a.currencycode) And c.CustomerNumber = d.Code And b.AcNo = e.AcNo")
                            TS.Append(" and e.acno=c.acno and e.scheme=a.code and e.acno=b.acno and b.acno=c.acno")
                            TS.Append(" and c.actype=a.code and a.code=c.actype and e.DepositNumber = b.DepositNumber ")
                            TS.Append(Replace(depNoStr, "dm", "e"))
                        End If

                        ' Without InterestPaymentDetail in this form, a first closeInd digit of 1
                        ' only excludes deposits whose status is 9.
                        If lintClosingInd = 1 Then TS.Append(" and " & GetIsNullForSQL() & "(e.status,0)<>9")

                        ' The customer-wise statement refers only to TblName, so it contains no
                        ' "monthlytransactions" text and takes the Else branch. It is ordered by
                        ' b's columns with no daily-transaction union. The account-range statement
                        ' is unioned with its Dailytransactions copy as in the co-operative form.
                        If TS.ToString.Contains("monthlytransactions") Then
                            TS.Append(" Union " & TS.ToString.Replace("monthlytransactions", "Dailytransactions"))
                            If DBType = DataBaseTypeEnum.Oracle Then
                                TS.Append(" order by acno,depositnumber ")
                            Else
                                TS.Append(" order by c.acno,e.depositnumber ")
                            End If
                        Else
                            TS.Append(" order by b.acno,b.depositnumber ")
                        End If

                    End If

                ElseIf lintClosedAcnoInd = 2 Then
                    ' A second closeInd digit of 2 returns interest by transaction date instead of
                    ' one total per deposit, and b.trndate is passed through to the result.
                    If mBankNature = BankNatureEnum.CoOperativeBank Then

                        TS.Append("select (case when f.IntMat = 0 then  f.PayToAcno else 0 end) as PayToAcno , a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,")
                        TS.Append(" d.rescity,d.respin,d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3,")
                        TS.Append(" d.contactCity,d.contactPin, e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber,")
                        TS.Append(" e.interestrate,e.PREMATURERATE,e.interestAmount,e.perioddays,e.periodmonth,e.depositnumber,b.trndate,")
                        TS.Append(" e.interestfrequency,e.intfrequency,e.interestpaid,c.CurrencyCode, b.intamount, ")
                        TS.Append(" e.ClosingDate as DepClosingDate, d.MemberNo, d.ITCode, (Select Max(Descr) From IncomeTax where Code=d.ITCode) as ITDesc ")
                        TS.Append(" from accounttype a,accounts c,customer d,DepositMaster e, InterestPaymentDetail f,")

                        ' In this co-operative form b is not grouped. Each qualifying transaction
                        ' becomes its own row with its own amount and date.
                        TS.Append(" (select m.acno,m.depositnumber,m.amount as intamount,m.trndate from")
                        TS.Append(" monthlytransactions m where " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1")
                        TS.Append(" and m.acno between " & StAcno & " and " & EnAcno & " and m.trndate between ")
                        TS.Append(" '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "'")
                        TS.Append(Replace(depNoStr, "dm", "m"))
                        TS.Append(" and m.CrDr<4 and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ) b")


                        TS.Append(" Where b.AcNo = c.AcNo And c.CustomerNumber = d.Code and UPPER(c.currencycode) = UPPER(a.currencycode) And b.AcNo = e.AcNo")
                        TS.Append(" and e.acno=c.acno and e.scheme=a.code and e.acno=b.acno and b.acno=c.acno")
                        TS.Append(" and c.actype=a.code and a.code=c.actype and e.DepositNumber = b.DepositNumber and f.intmat = 0 and c.acno = f.acno and f.DepositNumber = e.DepositNumber")
                        TS.Append(Replace(depNoStr, "dm", "e"))

                        ' As in the per-deposit form, a first closeInd digit of 1 requires
                        ' f.status = 1 and a deposit status other than 9.
                        If lintClosingInd = 1 Then TS.Append(" and f.status = 1 and " & GetIsNullForSQL() & "(e.status,0)<>9")

                        If TS.ToString.Contains("monthlytransactions") Then
                            TS.Append(" Union " & TS.ToString.Replace("monthlytransactions", "Dailytransactions"))
                            If DBType = DataBaseTypeEnum.Oracle Then
                                TS.Append(" order by acno,depositnumber ")
                            Else
                                TS.Append(" order by c.acno,e.depositnumber ")
                            End If
                        Else
                            TS.Append(" order by b.acno,b.depositnumber")
                        End If

                    Else

                        If mCustWise = False Then

                            TS.Append("select 0 as PayToAcno , a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,")
                            TS.Append(" d.rescity,d.respin,d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3,")
                            TS.Append(" d.contactCity,d.contactPin, e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber,")
                            TS.Append(" e.interestrate,e.PREMATURERATE,e.interestAmount,e.perioddays,e.periodmonth,e.depositnumber,b.trndate,")
                            TS.Append(" e.interestfrequency,e.intfrequency,e.interestpaid,c.CurrencyCode, b.intamount,")
                            TS.Append(" e.ClosingDate as DepClosingDate, d.MemberNo, d.ITCode, (Select Max(Descr) From IncomeTax where Code=d.ITCode) as ITDesc ")
                            TS.Append(" from accounttype a,accounts c,customer d,DepositMaster e, ")

                            ' Here IntAmount is the gross credit total. The reversal total is
                            ' carried as a separate column, and the outer select takes only
                            ' b.intamount.
                            TS.Append(" (select x.acno,x.depositnumber,x.intamount IntAmount," & GetIsNullForSQL() & "(y.intrevamount,0) as intrevamount,x.trndate from ")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount,min(m.trndate) as trndate from ")
                            TS.Append(" monthlytransactions m where " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 ")
                            TS.Append(" and m.acno between " & StAcno & " and " & EnAcno & " and m.trndate between  '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "' ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" and m.crdr<4 and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")
                            ' Grouping by trndate gives one x row per account, deposit and date,
                            ' so min(m.trndate) is just that date. y is grouped without the date,
                            ' so each dated x row for a deposit joins the same reversal total.
                            TS.Append(" group by m.acno,m.depositnumber,m.trndate ) x left outer join ")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intRevamount from ")
                            TS.Append(" monthlytransactions m where " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 ")
                            TS.Append(" and m.acno between " & StAcno & " and " & EnAcno & " and m.trndate between   '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "' ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" and m.crdr>3 and (m.type=21 or m.type=26)  and  m.vouchertype <> 75 ")
                            TS.Append(" and particulars like '%Int Rev to PL%' ")
                            TS.Append(" group by m.acno,m.depositnumber) y")

                            TS.Append(" on x.acno = y.acno and x.depositnumber =y.depositnumber) b")

                            TS.Append(" Where b.AcNo = c.AcNo And c.CustomerNumber = d.Code and UPPER(c.currencycode) = UPPER(a.currencycode) And b.AcNo = e.AcNo")
                            TS.Append(" and e.acno=c.acno and e.scheme=a.code and e.acno=b.acno and b.acno=c.acno")
                            TS.Append(" and c.actype=a.code and a.code=c.actype and e.DepositNumber = b.DepositNumber ")
                            TS.Append(Replace(depNoStr, "dm", "e"))
                        Else
                            TS.Append("select 0 as PayToAcno , a.alphacode,c.acno,d.name,d.resaddress1,d.resaddress2,d.resaddress3,")
                            TS.Append(" d.rescity,d.respin,d.code as Custno,d.contactAddress1,d.contactAddress2,d.contactAddress3,")
                            TS.Append(" d.contactCity,d.contactPin, e.depositdate,e.depositamount,e.Maturitydate,e.receiptnumber,")
                            TS.Append(" e.interestrate,e.PREMATURERATE,e.interestAmount,e.perioddays,e.periodmonth,e.depositnumber,b.trndate,")
                            TS.Append(" e.interestfrequency,e.intfrequency,e.interestpaid,c.CurrencyCode, b.intamount,")
                            TS.Append(" e.ClosingDate as DepClosingDate, d.MemberNo, d.ITCode, (Select Max(Descr) From IncomeTax where Code=d.ITCode) as ITDesc ")
                            TS.Append(" from accounttype a,accounts c,customer d,DepositMaster e, ")

                            ' The customer-wise per-date form subtracts reversals like the
                            ' per-deposit forms.
                            TS.Append(" (select x.acno,x.depositnumber,x.intamount- " & GetIsNullForSQL() & "(y.intrevamount,0) as IntAmount,x.trndate from ")

                            ' x is grouped only by account and deposit, so each deposit gives one
                            ' row dated with its earliest qualifying transaction. For example,
                            ' credits on two different dates collapse into one row carrying the
                            ' earlier date.
                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount,min(m.trndate) as trndate from ")
                            TS.Append(" " & TblName & "  m where ")
                            TS.Append(" m.crdr<4 ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" group by m.acno,m.depositnumber ) x left outer join")

                            TS.Append(" (select m.acno,m.depositnumber," & GetIsNullForSQL() & "(sum(m.amount),0) as intRevamount from ")
                            TS.Append(" " & TblName & "  m where ")
                            TS.Append(" m.crdr>3 ")
                            TS.Append(Replace(depNoStr, "dm", "m"))
                            TS.Append(" and particulars like '%Int Rev to PL%' ")
                            TS.Append(" group by m.acno,m.depositnumber) y")

                            TS.Append(" on x.acno = y.acno and x.depositnumber =y.depositnumber) b")

                            TS.Append(" Where b.AcNo = c.AcNo And c.CustomerNumber = d.Code and UPPER(c.currencycode) = UPPER(a.currencycode) And b.AcNo = e.AcNo")
                            TS.Append(" and e.acno=c.acno and e.scheme=a.code and e.acno=b.acno and b.acno=c.acno")
                            TS.Append(" and c.actype=a.code and a.code=c.actype and e.DepositNumber = b.DepositNumber ")
                            TS.Append(Replace(depNoStr, "dm", "e"))
                        End If

                        If lintClosingInd = 1 Then TS.Append(" and " & GetIsNullForSQL() & "(e.status,0)<>9")

                        ' This is the same union and ordering rule as the per-deposit forms. The
                        ' customer-wise statement reads only TblName, so it takes the Else branch.
                        If TS.ToString.Contains("monthlytransactions") Then
                            TS.Append(" Union " & TS.ToString.Replace("monthlytransactions", "Dailytransactions"))
                            If DBType = DataBaseTypeEnum.Oracle Then
                                TS.Append(" order by acno,depositnumber ")
                            Else
                                TS.Append(" order by c.acno,e.depositnumber ")
                            End If
                        Else
                            TS.Append(" order by b.acno,b.depositnumber")
                        End If

                    End If



                End If
            Else
                ' The tdsmaster form keeps rows whose ReversalInd is 0 or null and whose
                ' authorised flag is 0. It joins the account, customer, InterestPaymentDetail,
                ' branch and account type for each row.
                TS.Append("select (case when f.IntMat = 0 then  f.PayToAcno else 0 end) as PayToAcno ,b.acno,b.depositnumber,")
                TS.Append(" b.depositamount, b.interestamount as intamount, j.descr as ITDesc,b.interestrate,b.tdsamount,b.taxrate, ")
                TS.Append(" d.name,d.resaddress1,d.resaddress2,d.resaddress3,c.CurrencyCode, ")
                TS.Append(" d.rescity,d.respin,d.code as Custno,b.TrnDate,bm.code branchCode,bm.name branchname,a.Alphacode ")
                ' The IncomeTax subquery keeps one description per code through Max, so a code
                ' with several descriptions does not duplicate rows. Its left outer join keeps
                ' tdsmaster rows whose itcode has no description.
                TS.Append(" from tdsmaster b left outer join (select Code,Max(Descr) as Descr from IncomeTax group by code) j on b.itcode=j.code,accounts c,customer d ,InterestPaymentDetail f,branchmaster  bm,accounttype a ")
                TS.Append(" Where " & GetIsNullForSQL() & "(b.ReversalInd,0)=0 and b.Acno = c.Acno And c.CustomerNumber = d.Code   and b.authorised=0  and f.acno = b.acno and b.DepositNumber = f.DepositNumber and c.branchcode = bm.code and c.actype=a.code ")
                ' The deposit-number range is applied to InterestPaymentDetail's depositnumber
                ' here.
                TS.Append(Replace(depNoStr, "dm", "f"))
                ' Here closeInd is compared as a whole number. Only 0 adds f.status = 1 and an
                ' account status other than 9. Any other value, such as 11, adds no status filter.
                If closeInd = 0 Then
                    TS.Append(" and f.status = 1 and " & GetIsNullForSQL() & "(c.status,0)<>9  ")
                    ' mCustWise decides whether StAcno and EnAcno are compared with the customer
                    ' code or with the tdsmaster account number. Both sides of this If apply the
                    ' same date range.
                    If mCustWise = True Then
                        TS.Append(" and d.code between " & StAcno & " and " & EnAcno & " ")
                    Else
                        TS.Append(" and b.acno between " & StAcno & " and " & EnAcno & " ")
                    End If
                    TS.Append(" and b.trndate between '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and  '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "' ")
                Else
                    If mCustWise = True Then
                        TS.Append(" and d.code between " & StAcno & " and " & EnAcno)
                    Else
                        TS.Append(" and b.acno between " & StAcno & " and " & EnAcno)
                    End If
                    TS.Append(" and b.trndate between '" & CDate(StDate).ToString(SQLDATEFORMAT(False)) & "' and  '" & CDate(Endate).ToString(SQLDATEFORMAT(False)) & "' ")
                End If
                ' The tdsmaster form has no union, so it is ordered by account number alone.
                TS.Append(" order by b.acno")
            End If

            ' The final statement is opened through OpenDataTable with TableName, and the
            ' DataTable it returns becomes the function result.
            FDIntTDSCertiRS = OpenDataTable(TS.ToString, TableName, True)

        Catch ex As Exception
            ' Any failure, including a date that CDate cannot convert, is passed to LANVOVEXError, and
            ' the exception it returns is thrown.
            Throw LANVOVEXError(ex, "FDIntTDSCertiRS", gModuleName, True)
        Finally
            ' Drops the builder reference whether the query succeeded or threw.
            TS = Nothing
        End Try

    End Function
#End Region

End Class
