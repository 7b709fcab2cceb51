' Builds SQL queries from caller-supplied ranges and flags, runs each through OpenDataTable and
' returns the rows as a DataTable covering cheque books, fixed-deposit transactions, deposit
' advices, overdrafts and applied interest, government certificates, stock statements, accounts
' without insurance, TDS projections and post-dated cheques. Every method follows the same path:
' concatenate filter values into the SQL text, use GetIsNullForSQL and GetDateStringForSQL so the
' text suits the active database, open the table, and rewrap any exception through LANVOVEXError
' with gModuleName. The methods share no state among themselves and can be called in any order.
' They read only inherited members such as DBType, strLang, TableName and dbHelper.
' GetDataTableForNewFdAdvice is the one method that runs two dependent queries, using a value from
' the first to drive the second.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization

Partial Public Class dPRTProcess
    Inherits clsCommon

    ''' <summary>
    ''' Returns one row per cheque book issued to accounts from pStAcno to pEndAcno between the two
    ''' dates, with the customer's residential address. NoofBook is a correlated count of books for
    ''' the same account on the same issue date, so two books issued on one day both show 2.
    ''' Accounts with Status 9 are excluded, and a null status counts as 0.
    ''' </summary>
    Public Function GetChequeBookReqLetter(ByVal pBranchCode As Short, ByVal pStAcno As Long, ByVal pEndAcno As Long, ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pWorkingDate As Date) As DataTable
        Dim dTable As DataTable
        Dim strSQL As String
        Try
            strSQL = " select a.acno,a.Name,a.CustomerNumber ,cu.ResAddress1,cu.ResAddress2,cu.ResAddress3,cu.Rescity,cu.ResPin, " _
                   & " c.IssuedDate,c.Pages, c.ChequeNumber , c.Particulars, (select   Count(Acno) from  chequeBook where acno = a.acno  " _
                   & " and IssuedDate = c.issueddate) as NoofBook  from Chequebook c,Accounts a,Customer cu  where a.acno = c.acno and " _
                   & GetIsNullForSQL() & "(a.Status,0) <> 9 " _
                   & " and c.acno between  " & pStAcno & " and " _
                   & pEndAcno _
                   & "  and c.IssuedDate between '" _
                   & GetDateStringForSQL(pStDate, False) & "' and '" _
                   & GetDateStringForSQL(pEndDate, False) _
                   & "'  and  a.customernumber = cu.code Order by a.acno,c.IssuedDate"

            ' The table is returned as OpenDataTable gives it, with no empty check, unlike the
            ' later methods that turn an empty result into Nothing.
            dTable = OpenDataTable(strSQL, "GetChequeBookReqLetter", True)
            Return dTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeBookReqLetter", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Selects authorised fixed-deposit transactions for the single date Stdate. Each row is joined
    ''' to its deposit master record, customer addresses and account type, and left-joined to
    ''' remittance details, transaction type name and operator and supervisor codes. Each numeric
    ''' pair is an inclusive BETWEEN range.
    ''' </summary>
    Public Function getDataForFDVoucher(ByRef blndata As Boolean, ByVal Sbrcode As Integer, ByVal EBrcode As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, _
                                        ByVal sRecno As Double, ByVal Erecno As Double, ByVal sTNo As Short, ByVal eTNo As Short, ByVal TrTyp As Short, ByVal StAmt As Decimal, _
                                        ByVal EndAmt As Decimal, ByVal Stdate As Date, ByVal sysInd As Boolean, ByVal reprint As Boolean, ByVal WorkingDate As Date, ByVal pCreditDebit As Short) As DataTable
        Dim strSQL As String
        Dim lTableName As String
        Dim pTable As DataTable
        Try
            ' A zero upper bound means no upper limit, so it is widened to a large value. For
            ' example, eTNo 0 with sTNo 1 becomes EntryNode between 1 and 999. StAcno and EndAcno
            ' get no such widening, so EndAcno 0 gives no rows unless StAcno is also at or below
            ' 0.
            If eTNo = 0 Then eTNo = 999
            If Erecno = 0 Then Erecno = 99999
            If EBrcode = 0 Then EBrcode = 99999
            If EndAmt = 0 Then EndAmt = 9999999999999D
            ' Dates before the working date are read from the monthly table named by
            ' GetTrnMonthTableName. The working date itself and later dates use DailyTransactions.
            lTableName = "DailyTransactions"

            If Stdate < WorkingDate Then
                lTableName = GetTrnMonthTableName(Stdate, True)
            End If

            strSQL = "select a.branchcode, m.auto, a.acno, a.name, c.resaddress1, c.resaddress2, " & _
                     " c.resaddress3, C.rescity,c.resPin,c.office,c.OfficeAddress1 , c.OfficeAddress2, " & _
                     " c.OfficeAddress3,c.OffCity, c.OffPin,  " & _
                     " t.AlphaCode, t.AccountName ,tt.name as tname," & _
                     "o.alphacode as opr, " & _
                     " s.alphacode as spr,m.Auto, m.TrnDate, " & _
                     " m.DepositNumber, m.Status, Type, CrDr, a.CurrencyCode, " & _
                     " m.Amount, m.Particulars, m.AcType, LedgerNumber, m.ChequeNumber, m.ChequeAlpha,  m.ChequeDate, PassingIndicator, LoanAdjIndicator, m.VoucherNumber, " & _
                     " m.VoucherTakenFrom , m.VoucherType, ScrollID, TokenID, m.AdviceFlag, m.EntryNode , rd.remmitername,rd.favouring ,rd.instrumentnumber as ddno , rd.scheduletype," & _
                     "rd.schedulenumber, " & _
                     " d.ReceiptNumber,d.DepositDate,d.DepositAmount,d.MaturityDate,d.InterestRate,d.InterestCreditToAccount,d.MaturityAmount,d.Paymentmode,d.PeriodMonth,d.PeriodDays,d.InterestAmount,d.ExcessInterest,d.InterestPaid,d.ProvisionDate,d.closingdate,d.prematurerate,d.prematureAmount,d.interestindicator,d.DateofDeposit "

            ' Batch number and ledger account columns are appended after the deposit fields, so
            ' column positions depend on this order.
            strSQL &= ", m.tdbatchnumber "

            strSQL &= ", t.glaccountnumber, t.interestpayableaccount ,t.InterestPaidAccount "
            ' The transaction table is last in the comma list, so the LEFT OUTER JOINs attach to
            ' alias m. The clause ends with "and ", so the next fragment must open with a
            ' condition. Only account types with basetype 6 and schemenature 'F' qualify, and
            ' currency codes are compared without regard to case.
            strSQL = strSQL & " from accounts a, customer c,accounttype t, DepositMaster d," & lTableName & " m" _
                   & " LEFT OUTER JOIN trnremitdetails rd ON m.auto=rd.auto and m.acno=rd.acno and m.trndate=rd.trndate " _
                   & "LEFT OUTER JOIN TransactionType tt on  m.type = tt.code LEFT OUTER JOIN users o on m.operator = o.code " _
                   & "LEFT OUTER JOIN users s on m.supervisor = s.code " _
                   & " Where t.basetype=6 and t.schemenature='F' and a.CustomerNumber=c.Code and m.acno=d.acno " _
                   & "and m.depositnumber=d.depositnumber and m.Acno = a.Acno " _
                   & " And a.AcType = t.Code " _
                   & " and UPPER(a.currencycode) = UPPER(t.currencycode) and  m.authorised=1 and "

            ' A TrTyp of 0 keeps every transaction type. Both branches still require a status of
            ' null or 0.
            If TrTyp <> 0 Then
                strSQL = strSQL & " " & GetIsNullForSQL() & "(m.status,0)=0 and m.type=" & CStr(TrTyp)
            Else
                strSQL = strSQL & " " & GetIsNullForSQL() & "(m.status,0)=0 "
            End If
            ' Equality, not a range: only transactions dated exactly Stdate are returned.
            strSQL = strSQL & " and m.trndate ='" & GetDateStringForSQL(Stdate, False) & "'"
            strSQL = strSQL & " and m.acno between " & StAcno & " and " & EndAcno
            ' A null EntryNode is treated as 0, so such rows pass only when sTNo is 0 or less.
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(m.EntryNode,0) between " & sTNo & " and " & eTNo & " and m.amount between " & StAmt & " and " & EndAmt

            ' Without reprint, rows whose PrintVoucher is 1 are left out. A null value counts as
            ' not yet printed.
            If reprint = False Then
                strSQL = strSQL & " and " & GetIsNullForSQL() & "(m.PrintVoucher,0) <> 1 "
            End If

            If sysInd = True Then
                strSQL = strSQL & " and m.SystemGenerated = 1 "
            End If
            ' A pCreditDebit of -1 keeps every CrDr value. A value of 1 keeps CrDr below 4, and
            ' any other value keeps CrDr of 4 and above.
            If Not pCreditDebit = -1 Then
                If pCreditDebit = 1 Then
                    strSQL = strSQL & " and m.crdr < 4 "
                Else
                    strSQL = strSQL & " and m.crdr >= 4 "
                End If
            End If

            strSQL = strSQL & " and m.auto between " & sRecno & " and " & Erecno
            ' Sorting by account and deposit number groups all rows of one deposit together.
            pTable = OpenDataTable(strSQL & " order by a.acno, d.depositnumber", "", True)
            Return pTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getVoucherPrint", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Runs two steps. It first finds the authorised DailyTransactions row with VoucherType 71 and
    ''' CrDr below 4 for the given deposit, excluding types 21 and 26. It then returns every
    ''' authorised, status-0 row that shares that row's ScrollID. The method returns Nothing when
    ''' either step finds nothing.
    ''' </summary>
    Public Function GetDataTableForNewFdAdvice(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pDepNo As Short) As DataTable
        Dim daTable As DataTable
        Dim dTable As DataTable = Nothing
        Dim scid As Integer
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT " & dbHelper.GetFieldNames("DailyTransactions") _
                & " FROM DailyTransactions WHERE CrDr < 4 AND Status=0 AND VoucherType=71 AND Authorised=1 AND Type <> 21 AND Type <> 26 AND BranchCode=" _
                & pBranchCode _
                & " AND AcNo=" & pAcNo _
                & " AND DepositNumber=" & pDepNo


            ' The same alias "Table1" is reused for both queries, and daTable is overwritten by
            ' the second.
            daTable = OpenDataTable(strSQL, "Table1", True)


            ' No matching transaction returns Nothing rather than an empty table, so callers must
            ' test for Nothing.
            If IsNothing(daTable) OrElse daTable.Rows.Count = 0 Then
                Return dTable
            End If

            ' Only the first matching row's scroll is used. A null ScrollID makes CInt raise an
            ' error, which is rethrown through LANVOVEXError.
            scid = CInt(daTable.Rows(0).Item("ScrollID"))
            ' A ScrollID of 0 gives nothing to group on, so the method stops and returns Nothing.
            If scid = 0 Then
                Return dTable
            End If

            ' This query has no branch, account or deposit filter, so rows from other accounts
            ' posted in the same scroll are returned too.
            strSQL = "SELECT " & dbHelper.GetFieldNames("DailyTransactions") _
                & " FROM DailyTransactions WHERE Status=0 AND Authorised=1 AND ScrollID=" & scid

            daTable = OpenDataTable(strSQL, "Table1", True)
            Return daTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableForNewFdAdvice", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs in one of two modes. Without FDODInt it lists overdrawn balances between mFromDate and
    ''' mToDate. With FDODInt it lists applied interest for the accounts FAcNo to TAcNo in
    ''' pBranchCode between pDate and TDate. Each mode ignores the other mode's parameters.
    ''' </summary>
    Public Function GetDataTableForOverDraft(ByVal pBranchCode As Short, _
                                                         ByVal FAcNo As Long, _
                                                         ByVal TAcNo As Long, _
                                                         ByVal pDate As Date, Optional ByVal FDODInt As Boolean = False, Optional ByVal TDate As Date = Nothing, Optional ByVal SelTYpe As Short = 0, Optional ByVal mFromDate As Date = Nothing, Optional ByVal mToDate As Date = Nothing) As DataTable

        Dim daTable As DataTable
        Dim dTable As DataTable = Nothing
        Dim strSQL As String = ""
        Dim strIntType As String
        strIntType = String.Empty
        Try

            If FDODInt = False Then

                ' The first half covers dated balances below zero for accounts with a limit active
                ' on that date, meaning effective on or before it and renewing after it. Amount
                ' sums all such drawing powers, and TODAmt is the absolute balance minus that sum.
                ' HAVING keeps only a positive excess: a balance of -150000 against 100000 gives
                ' 50000, while -80000 gives -20000 and is dropped. The second half takes negative
                ' balances with no active limit, with Amount 0 and TODAmt equal to the full
                ' absolute balance. FDOD is the balance divided by 100000.
                strSQL = "select 1 as EVBEFEN,a.trndate,t.currencycode,m.actype,a.acno,m.name,t.alphacode,t.accountname, c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,  " _
                       & GetIsNullForSQL() & "(closingbalance,0) as Clearbalance,  (" & GetIsNullForSQL() & "(closingbalance,0)/100000) as FDOD,   " _
                       & "sum(l.Drawingpower) as Amount ,  abs(" & GetIsNullForSQL() & "(closingbalance,0))-sum(l.Drawingpower) As TODAmt  from balances a ,limitaccount l,accounts m,accounttype t ,customer c " _
                       & " where a.acno = l.acno and m.acno=a.acno  and m.actype = t.code and m.status <> 9 and closingbalance <0  and trndate between '" _
                       & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) _
                       & "' and m.customernumber= c.code  and effectivedate <=a.trndate and Renewaldate >a.trndate and l.status <> 9  group by a.acno,a.trndate,closingbalance,t.currencycode,m.actype,t.alphacode,t.accountname,m.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin  " _
                       & "having abs(" & GetIsNullForSQL() & "(closingbalance,0))-sum(l.Drawingpower) > 0  union all  " _
                       & "select 1 as EVBEFEN,a.trndate,t.currencycode,m.actype,a.acno,m.name,t.alphacode,t.accountname,  c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,  " _
                       & GetIsNullForSQL() & "(closingbalance,0) as Clearbalance,  (" & GetIsNullForSQL() & "(closingbalance,0)/100000) as FDOD,  0 as Amount ,  abs(" & GetIsNullForSQL() & "(closingbalance, 0)) As TODAmt " _
                       & " from balances a ,accounts m,accounttype t,customer c  where m.acno = a.acno  and m.actype = t.code and m.status <> 9 and closingbalance <0   and m.customernumber= c.code " _
                       & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) _
                       & "'  and m.acno not  in(select acno from limitaccount l where effectivedate <=a.trndate and Renewaldate >a.trndate and l.status <> 9 )  and " _
                        & GetIsNullForSQL() & "(closingbalance,0) <0 "
            Else
                ' SelTYpe 1 keeps rows with debit interest and 2 keeps rows with penal interest.
                ' Any other value adds no interest filter.
                If SelTYpe = 1 Then
                    strIntType = " and IA.DrInterest > 0 "
                ElseIf SelTYpe = 2 Then
                    strIntType = " and IA.PenalInterest > 0 "
                End If
                ' Applied-interest rows are matched to calculation history drawn from both
                ' interestcalchistory and InterestCalcHistoryLog. The match requires the same
                ' account, a calculation date in range, and user-input start and end dates equal
                ' to the interest from and to dates. InterestMaster is left-joined, so EffDate is
                ' null when no master row exists for that apply date.
                strSQL = " select a.Acno, clearbalance,a.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,IA.intFromDate,IA.IntToDate" _
                          & " ,IA.IntApplyDate,IA.CrInterest,IA.DrInterest,IA.PenalInterest,am.drinterestappldate,Ih.IntCalcDate,IM.EffDate " _
                          & " from accountmaster am,accounts a,customer c,IntAppliedDetails IA" _
                          & " Left Outer Join InterestMaster IM on IA.IntApplyDate=IM.IntApplyDate and IA.AcNo=IM.AcNo ,  " _
                          & "(select distinct Acno,IntCalcDate,userinputstdate,userinputenddate from  interestcalchistory ih where  Ih.IntCalcDate between '" & GetDateStringForSQL(pDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' union all select distinct Acno,IntCalcDate,userinputstdate,userinputenddate from  InterestCalcHistoryLog ih where  Ih.IntCalcDate between '" & GetDateStringForSQL(pDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "') ih " _
                          & " where am.acno  = IA.acno and a.acno= am.acno and a.customernumber= c.code  and a.AcNo >= " & FAcNo & " and a.AcNo <= " & TAcNo & " and a.BranchCode = " & pBranchCode & " and IA.IntApplyDate between '" & GetDateStringForSQL(pDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "'  and ih.acno=a.acno and ih.intcalcdate between '" & GetDateStringForSQL(pDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and ih.userinputstdate= ia.intfromdate  and  ih.userinputenddate= ia.inttodate " & strIntType & "  order By a.AcNo "
            End If
            daTable = OpenDataTable(strSQL, "Table1", True)
            ' An empty result is returned as Nothing, not as a zero-row table.
            If IsNothing(daTable) OrElse daTable.Rows.Count = 0 Then
                Return dTable
            End If
            Return daTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableForNewFdAdvice", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists government certificate securities. Without MatuRityDtWise it filters by registration
    ''' number, with single quotes doubled, and ignores the dates. With MatuRityDtWise it ignores
    ''' RegNo and selects certificates whose securitydata row (securitybasecode 3, fieldnumber 7)
    ''' has ValueD between FromDate and ToDate.
    ''' </summary>
    Public Function GetDataTableNSCKVP(ByVal RegNo As String, Optional ByVal FromDate As Date = Nothing, Optional ByVal ToDate As Date = Nothing, _
                                       Optional ByVal MatuRityDtWise As Boolean = False, Optional ByVal FromCertiNo As Integer = -1, _
                                       Optional ByVal ToCertiNo As Integer = -1, Optional ByVal FromAcNo As Long = 0, Optional ByVal ToAcNo As Long = 0) As DataTable

        Dim daTable As DataTable
        Dim dTable As DataTable = Nothing
        Dim strSQL As String = ""
        Dim strCondition As String
        strCondition = ""
        Try
            ' Each optional range applies only when both of its ends are given. Certificate
            ' numbers use -1 as "not given" and account numbers use 0, so a single supplied bound
            ' is ignored.
            If FromCertiNo <> -1 And ToCertiNo <> -1 Then
                strCondition = " and g.CertNo >= " & FromCertiNo & " and g.CertNo <= " & ToCertiNo & " "
            End If
            If FromAcNo <> 0 AndAlso ToAcNo <> 0 Then
                strCondition = strCondition & " and g.acno between " & FromAcNo & " and " & ToAcNo & " "
            End If
            If MatuRityDtWise = False Then
                strSQL = "select g.RegistrationNo as RegNo,g.PostOfficeName as PostOfficeName,a.name as AcName,a.AcNo as AcNo,g.CertNo as CertificateNo,g.SecurityValue as Amount,g.maturitydate,g.DepositDate,g.CertiFrom as FromCertificate ,g.CertiTo as ToCertificate,g.SecDescr  from GovtCertSecurity g,accounts a where registrationno ='" & Replace(RegNo, "'", "''") & "' and g.acno = a.acno " & strCondition

            Else
                ' Only this branch sorts by account. The registration-number branch returns rows
                ' in whatever order the database gives.
                strSQL = "select SD.ValueD,SD.SerialNumber,g.RegistrationNo as RegNo," _
                        & "g.PostOfficeName as PostOfficeName,a.name as AcName, " _
                        & " a.AcNo as AcNo,g.CertNo as CertificateNo,g.SecurityValue as Amount,g.maturitydate,g.DepositDate " _
                        & " ,g.CertiFrom as FromCertificate ,g.CertiTo as ToCertificate,g.SecDescr " _
                        & " from GovtCertSecurity g,accounts a,securitydata SD where g.acno = a.acno " _
                        & "  and SD.securitybasecode=3 and SD.fieldnumber=7 and SD.Acno = a.Acno and sd.SerialNumber=g.SerialNumber " _
                        & "  and SD.ValueD between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & strCondition & " Order By g.acno"
            End If

            daTable = OpenDataTable(strSQL, "Table1", True)
            If IsNothing(daTable) OrElse daTable.Rows.Count = 0 Then
                Return dTable
            End If
            Return daTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableNSCKVP", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the month and year of StockTransaction rows for one account whose TrnDate is null
    ''' and whose DueDate falls between the two dates.
    ''' </summary>
    Public Function GetStrFrmStockTran(ByVal mAcno As Double, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
        Dim strSQL As String
        Dim daTable As DataTable
        Try

            strSQL = "select StockMth,StockYr from StockTransaction where TrnDate is null and Acno =  " & mAcno & "  and DueDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"

            daTable = OpenDataTable(strSQL, "StockTransaction", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLmtDocExpir", gModuleName, True)
        End Try
        ' Reached only when the query succeeded, because the Catch always throws.
        Return daTable
    End Function
    ''' <summary>
    ''' Lists accounts of base type 4 or 5 that have no InsuranceDetails row, are not status 9 and
    ''' were opened between StDate and EndDate. When CustInd is "A", in any case, the numeric range
    ''' applies to the account number; otherwise it applies to the customer code. strLang is
    ''' inserted as is, so its value must already be valid SQL.
    ''' </summary>
    Public Function GetPendingInsur(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Object, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal intInsType As Integer = 0) As DataTable
        Dim dTable As DataTable
        Dim strSQL As String
        Try
            strSQL = ""
            ' Each database type gets its own text, with nvl and UPPER(langid) for Oracle and
            ' isnull for SQL Server. Only the SQL Server text also requires the account type's
            ' currency to match the account's. Any other DBType leaves strSQL empty.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                strSQL = "select a.branchcode,am.acno,c.name,c.resaddress1, c.resaddress2, c.resaddress3," _
                        & " C.rescity, c.resPin,c.resphone1,c.resphone2,c.office, c.OfficeAddress1 ," _
                        & " c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin," _
                        & " t.AlphaCode , t.AccountName, am.CLearBalance, c.code as CustNo , a.CurrencyCode,(select descr from classification where code = c.classification and UPPER(langid) = " & strLang.ToUpper() & ") as classification "

                ' The four blank date columns give the result a fixed set of columns even though
                ' no insurance or limit dates are selected here.
                strSQL &= " , '' as oInsuranceDate, '' as oRenewalDate, '' as oLIMITDT, '' as oLIMITRENDT"

                strSQL = strSQL _
                        & " from accountmaster am," _
                        & " (select * from accounts where acno not in (select acno from InsuranceDetails) and basetype in (4,5) and nvl(status,0)<>9) a, customer c ,accounttype t " _
                        & " Where  nvl(a.status,0) <> 9 and am.Acno = a.Acno And a.CustomerNumber = c.Code " _
                        & "and a.actype = t.code " _
                        & "and a.openingDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and " _
                        & IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                strSQL = "select a.branchcode,am.acno,c.name,c.resaddress1, c.resaddress2, c.resaddress3," _
                        & " C.rescity, c.resPin,c.resphone1,c.resphone2,c.office, c.OfficeAddress1 ," _
                        & " c.OfficeAddress2, c.OfficeAddress3, c.OffCity, c.OffPin," _
                        & " t.AlphaCode , t.AccountName, am.CLearBalance,c.code as CustNo , a.CurrencyCode, " _
                        & "classification =(select descr from classification where code = c.classification  and langid = " & strLang.ToUpper() & ") "

                strSQL &= " , '' as oInsuranceDate, '' as oRenewalDate, '' as oLIMITDT, '' as oLIMITRENDT"

                strSQL = strSQL _
                        & " from accountmaster am,(select * from accounts where acno not in (select acno from InsuranceDetails) " _
                        & "and basetype in (4,5) and isnull(status,0)<>9) a, customer c ,accounttype t " _
                        & "Where isnull(a.status,0) <> 9 and  am.Acno = a.Acno And a.CustomerNumber = c.Code " _
                        & "and a.actype = t.code  and t.currencycode = a.currencycode " _
                       & "and a.openingDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and " _
                        & IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            End If
            ' The table is opened under the inherited TableName.
            dTable = OpenDataTable(strSQL, TableName, True)

            Return dTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsurRenew", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored TDS projection rows for every account whose customer number falls in the
    ''' range, sorted by customer. The two TOTAL columns come back as empty strings.
    ''' </summary>
    Public Function GetTDSProjection(ByVal StCusNo As Double, ByVal EndCusNo As Double) As DataTable
        Dim dTable As DataTable
        Dim strSQL As String
        Try

            strSQL = ""

            strSQL = " select t.acno,a.CustomerNumber, a.Name as ACNAME,t.FromDate,t.ToDate,t.Interest as INTAMOUNT,t.TDSAmount as AMOUNT,t.DepositNumber,'' as TOTALCALINTAMOUNT,'' as TOTALCALAMOUNT  " _
                   & " from tdsprojection t,accounts a where   t.Acno=a.Acno and a.CustomerNumber between " & StCusNo & " and " & EndCusNo _
                   & " order by  a.CustomerNumber "

            dTable = OpenDataTable(strSQL, TableName, True)
            Return dTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDSProjection", gModuleName, True)
        End Try
    End Function
    Public Function GetPDCtransaction(ByVal StAcNo As Double, ByVal EndAcNo As Double, ByVal NoOfChque As Short) As DataTable
        Dim dTable As DataTable
        Dim strSQL As String
        Try

            strSQL = ""

            ' The inner query totals cheques and amounts per account across all PDCTransaction
            ' batches. Used counts detail rows with status 3 or 5, and Remain counts detail rows
            ' with status 1, each joined through PDCAuto to the batch's auto number. Accounts
            ' without such detail rows get 0 through the null check.
            strSQL = " select g.AcNo,a.Name, g.NoOfCheques,g.Used,g.Remain, a.BranchCode,g.TotalAmount," _
                     & "  a.CustomerNumber,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity," _
                    & "c.ResCityCode, " _
                    & "   c.ResPhone1, c.ResPhone2, c.ResPin" _
                    & "  from   (select p.acno ,sum(p.noofcheques) as NoOfCheques,sum(p.totalamount)as totalamount," _
                    & GetIsNullForSQL() & "(sum(p1.Used),0) as used ," _
                    & GetIsNullForSQL() & "(sum(p2.Remain),0) as Remain " _
                    & "	from PDCTransaction p " _
                    & "	 	left outer join  (select PDCAuto, " _
                    & GetIsNullForSQL() & "(count(*),0) Used from PDCTransactionDet " _
                    & " 	where (" _
                    & GetIsNullForSQL() & "(status,0) =3 or " _
                    & GetIsNullForSQL() & "(status,0) =5) group by pdcauto)  p1 " _
                    & " 	on p1.pdcauto = p.auto " _
                    & "	Left outer join (select pdcauto, " _
                    & GetIsNullForSQL() & "(count(*),0) as Remain from PDCTransactionDet " _
                    & " 	where status =1 group by pdcauto) p2 on p2.pdcauto = p.auto     " _
                    & "	group by p.acno)g,accounts a ,customer c " _
                    & " where  g.AcNo between " & StAcNo & " and " & EndAcNo
            ' Keeps accounts whose remaining count lies from 0 up to NoOfChque. For example, with
            ' NoOfChque 2, accounts with 0 to 2 remaining are listed and one with 3 is not.
            ' Accounts with status 9 are excluded.
            strSQL = strSQL _
                    & " and  " & GetIsNullForSQL() & "(g.remain,0) between 0 and " & NoOfChque & " " _
                    & " and g.AcNo = A.acno and A.customernumber = c.code and   " & GetIsNullForSQL() & "(A.Status,0)<>9 " _
                    & " and A.customernumber = c.code order by g.AcNo  "

            dTable = OpenDataTable(strSQL, TableName, True)
            Return dTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPDCtransaction", gModuleName, True)
        End Try
    End Function
End Class
