' Runs read-only SQL reports over the banking tables and returns each result as a DataTable. The
' reports cover loan interest certificates, tax totals per deposit, limit reviews that are due,
' customers missing KYC data, repeated cheque returns, and salary-deduction instalments not yet
' received. Each method builds one SQL string from its arguments and runs it through
' OpenDataTable. Helpers from clsCommon keep the SQL portable across database types:
' GetIsNullForSQL, GetDateStringForSQL, SQLDATEFORMAT and GetTrnMonthTableName. Any failure is
' wrapped through LANVOVEXError with the method name and rethrown, so callers never receive a
' partial result.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Solroza.Banking.CBS.CBSData.clsCommon
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dPRTProcess
    Inherits Solroza.Banking.CBS.CBSData.clsCommon
#Region " Const Declaration "

#End Region

    ''' <summary>
    ''' Returns one row per loan account per transaction date, giving the summed interest-type
    ''' postings (type 21, crdr above 3, authorised, status null or 0) in the date range, plus
    ''' customer and account details and a balance. pStDate, pEnDate and pWorkingdate are Objects
    ''' and must convert with CDate.
    ''' </summary>
    Public Function LoanInterestCertDateWise(ByVal pStAcNo As Double, ByVal pEnAcno As Double, ByVal pStDate As Object, ByVal pEnDate As Object, ByVal pCloseInd As Short, Optional ByVal pWorkingdate As Object = Nothing) As DataTable

        Try

            ' Chooses which transaction source feeds the interest subquery, by comparing the range
            ' with the working date. For example, 5 to 20 March with working date 25 March selects
            ' only the March month table. 5 to 25 March with working date 25 March selects
            ' DailyTransactions union the March table. 5 February to 10 March, not ending on the
            ' working date, selects MonthlyTransactions.
            Dim trnTableName As String = ""

            ' Start, end and working date are all the same day, so only the current day's
            ' DailyTransactions are read.
            If CDate(pStDate) = CDate(pEnDate) AndAlso CDate(pStDate) = CDate(pWorkingdate) Then
                trnTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from DailyTransactions)  "
            ElseIf CDate(pStDate) <> CDate(pWorkingdate) AndAlso CDate(pEnDate) <> CDate(pWorkingdate) AndAlso CDate(pStDate).Month = CDate(pEnDate).Month AndAlso CDate(pStDate).Year = CDate(pEnDate).Year Then
                trnTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from " & GetTrnMonthTableName(CDate(pStDate), True) & ")  "
            ElseIf CDate(pStDate) <> CDate(pWorkingdate) AndAlso CDate(pEnDate) = CDate(pWorkingdate) AndAlso CDate(pStDate).Month = CDate(pEnDate).Month AndAlso CDate(pStDate).Year = CDate(pEnDate).Year Then
                trnTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from DailyTransactions union all select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from " & GetTrnMonthTableName(CDate(pStDate), True) & ")  "
            ElseIf CDate(pStDate) <> CDate(pWorkingdate) AndAlso CDate(pEnDate) <> CDate(pWorkingdate) Then
                trnTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from MonthlyTransactions)  "
            ElseIf CDate(pStDate) <> CDate(pWorkingdate) AndAlso CDate(pEnDate) = CDate(pWorkingdate) Then
                trnTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from DailyTransactions union all select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from MonthlyTransactions)  "
            End If

            Dim GenSql As String

            ' When the range ends on the working date, ClearBalance is taken directly from
            ' AccountMaster as the current balance. Otherwise the balance as of pEnDate is rebuilt
            ' from the Balances table in one of the two branches below.
            If pEnDate = pWorkingdate Then
                GenSql = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2," &
                         " at.alphacode,a.acno,a.name,a.openingdate,ln.principle,l1.trndate,l1.intamount,0 as prinamount, a.CurrencyCode,am.ClearBalance " &
                         " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " &
                         " (select m.acno,m.trndate," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount from " & trnTableName & " m,loandetails l  " &
                         "  where l.acno between " & pStAcNo & " and " & pEnAcno & " and m.acno=l.acno and m.type=21 and m.crdr>3 and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 and m.trndate between '" & CDate(pStDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' group by m.acno,m.trndate) l1 where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " &
                         " and UPPER(a.currencycode) = UPPER(at.currencycode) " &
                         " and a.acno = am.acno and l1.acno = am.acno " &
                         " and a.customernumber=c.code"


            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                ' Oracle form of the historic balance. It takes the ClosingBalance on pEnDate. If
                ' there is none, it takes the OpeningBalance of the earliest later Balances row,
                ' with rownum < 2 limiting it to one row. If that is also missing, it falls back
                ' to the account's OpeningBalance.
                GenSql = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2," &
                           " at.alphacode,a.acno,a.name,a.openingdate,ln.principle,l1.trndate,l1.intamount,0 as prinamount, a.CurrencyCode, " _
                           & " NVL((select ClosingBalance from Balances where trndate = '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' and a.acno = acno) ," _
                           & " NVL((select * from (select OpeningBalance from Balances  " _
                           & "  where trnDate > '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' " _
                           & "  and a.acno = acno  order by TrnDate) where rownum < 2),a.OpeningBalance))" _
                           & " as ClearBalance  " _
                           & " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " &
                           " (select m.acno,m.trndate," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount from " & trnTableName & " m,loandetails l    " &
                           " where l.acno between " & pStAcNo & " and " & pEnAcno &
                           " and m.acno=l.acno and m.type=21 and m.crdr>3 and " & GetIsNullForSQL() &
                           "(m.status,0)=0 and m.authorised=1 and m.trndate between '" & CDate(pStDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' group by m.acno,m.trndate) l1 where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " &
                             " and UPPER(a.currencycode) = UPPER(at.currencycode) " &
                             " and a.acno = am.acno and l1.acno = am.acno " &
                              " and a.customernumber=c.code"
            Else
                ' Same fallback chain as the Oracle branch, written with Isnull and Top 1 for the
                ' other database types.
                GenSql = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2," &
                         " at.alphacode,a.acno,a.name,a.openingdate,ln.principle,l1.trndate,l1.intamount,0 as prinamount, a.CurrencyCode, " _
                         & " Isnull((select ClosingBalance from Balances where trndate = '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' and a.acno = acno) ," _
                         & " IsNull((select Top 1 OpeningBalance from Balances  " _
                         & "  where trnDate > '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' " _
                         & "  and a.acno = acno  order by TrnDate),a.OpeningBalance) )" _
                         & " as ClearBalance  " _
                         & " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " &
                         " (select m.acno,m.trndate," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount from " & trnTableName & " m,loandetails l   " &
                           " where l.acno between " & pStAcNo & " and " & pEnAcno &
                         " and m.acno=l.acno and m.type=21 and m.crdr>3 and " & GetIsNullForSQL() &
                         "(m.status,0)=0 and m.authorised=1 and m.trndate between '" & CDate(pStDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' group by m.acno,m.trndate) l1 where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " &
                         " and UPPER(a.currencycode) = UPPER(at.currencycode) " &
                         " and a.acno = am.acno and l1.acno = am.acno " &
                         " and a.customernumber=c.code"
            End If

            ' When pCloseInd is 0, accounts with status 9 are left out. Any other value keeps
            ' them.
            If pCloseInd = 0 Then
                GenSql &= " and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If
            GenSql &= " order by a.acno"

            ' The ordering clause is appended after the optional status filter, so the filter
            ' stays inside the WHERE clause.
            Return OpenDataTable(GenSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanInterestCertDateWise", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Sums TDSAmount and averages TaxRate over tdsmaster rows for one account and deposit number
    ''' in the date range, skipping rows whose ReversalInd is set to anything but 0.
    ''' </summary>
    Public Function GetTaxAmountAndRate(ByVal pAcno As Double, ByVal pDepNo As Integer, ByVal pStDate As Date, ByVal pEnDate As Date) As DataTable
        Dim GenSql As String
        Try
            ' There is no GROUP BY, so the aggregate always yields exactly one row. Its values are
            ' NULL when nothing matches.
            GenSql = "select sum(TDSAmount) TDSAmount,avg(TaxRate) TaxRate from tdsmaster" &
                " where acno = " & pAcno & " and depositnumber = " & pDepNo & _
                " and trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' and " &
                GetIsNullForSQL() & "(ReversalInd,0)=0 "

            Return OpenDataTable(GenSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTaxAmountAndRate", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists limit accounts in one branch that have an open review, meaning the review date is
    ''' null, with a due date between StDate and Endate. Each row joins limit, account, account
    ''' type, customer and review details.
    ''' </summary>
    Public Function GetLimitReview(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal WorkingDate As Date, StDate As Date, Endate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim GenSql As String

        Try
            GenSql = "select a.branchcode,am.acno,c.code as mcode,c.name,c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin," _
                     & "c.ResPhone1 , c.ResPhone2 ,c.office,c.OfficeAddress1 , c.OfficeAddress2," _
                     & " c.OfficeAddress3, c.OffCity, c.OffPin, '' as StrStockMon , t.AlphaCode , t.AccountName," _
                     & " CLearBalance, PendingClg, l.*, a.CurrencyCode "
            ' When mShowSecondDate is set, each key limit date is mapped to its RegionDate through
            ' RegionDateMst. Otherwise empty strings fill the same five column names, so callers
            ' see one column layout either way.
            If mShowSecondDate Then
                GenSql = GenSql & " , (Select RegionDate From RegionDateMst where EnglishDate = DocRenewalDate) as oDocRenewalDate " _
                        & " , (Select RegionDate From RegionDateMst where EnglishDate = RenewalDate) as oRenewalDate " _
                        & " , (Select RegionDate From RegionDateMst where EnglishDate = DocumentDate) as oDocumentDate " _
                        & " , (Select RegionDate From RegionDateMst where EnglishDate = SanctionDate) as oSanctionDate " _
                        & " , (Select RegionDate From RegionDateMst where EnglishDate = StockEffectiveDate) as oStockEffectiveDate "
            Else
                GenSql = GenSql & " , '' as oDocRenewalDate, '' as oRenewalDate, '' as oDocumentDate, '' as oSanctionDate, '' as oStockEffectiveDate"
            End If
            ' ICBS ENHANCEMENT LIMIT REVIEW 
            GenSql = GenSql & " ,lr.Auto,lr.DueDate,lr.ReveiewBy,lr.Remarks,lr.Operator,lr.EntryDate,lr.DocumentDetails,lr.ScrutinyReq,lr.ScrutinyDetails "
            ' limitreviewtrn is matched to limitaccount on both acno and limit number, so an
            ' account with several limits yields one row per pending review of each limit.
            GenSql = GenSql & " from accountmaster am,accounts a, customer c ,accounttype t, limitaccount l, limitreviewtrn LR "
            ' CustInd "A" (in any case) applies StAcno..EndAcno to account numbers. Any other
            ' value applies the range to customer codes. Limits with TodAtInt set, and limits or
            ' accounts with status 9, are excluded.
            GenSql = GenSql & " Where l.acno=lr.acno and l.limitnumber=lr.LimitNo and a.Acno = am.Acno and a.currencycode = t.currencycode " _
                     & " And a.Acno = l.Acno And a.CustomerNumber = c.Code " _
                     & " and a.actype = t.code and a.branchcode =" & BrCode & " and " _
                     & GetIsNullForSQL() & "(l.TodAtInt ,0) = 0  and " _
                     & GetIsNullForSQL() _
                     & "(l.Status,0)<>9 and " _
                     & IIf(UCase(CustInd) = "A", "a.acno", "c.code") _
                     & " Between " & StAcno & " and " & EndAcno _
                     & " and " _
                     & GetIsNullForSQL() _
                     & "(a.status,0)<>9 " _
                     & " and LR.Reveiewdate Is Null "

            ' Due dates are compared inclusively at both ends of the range.
            GenSql = GenSql & " and LR.DueDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "'"

            GenSql += " order  by l.acno "

            Return OpenDataTable(GenSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitReview", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns accounts opened in the date range for one branch and base type, where both account
    ''' and customer have authorised = 0 and status other than 9. Customers with any
    ''' CustomerDocReceived row whose status is not 9 are left out.
    ''' </summary>
    Public Function GetKYCDetailsPendlingRecords(ByVal mBranchCode As Integer, ByVal fromACNo As Double, ByVal ToAcNo As Double, ByVal mBaseType As Short, ByVal mWorkingDate As Date, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
        Dim GenSql As String = ""
        Try

            ' The branch, base type, account range and opening-date filters sit in the join
            ' condition rather than the WHERE clause. Because these are inner joins, the result is
            ' the same either way.
            GenSql = " select at.alphacode,a.acno,c.Name,c.ResAddress1,c.Resaddress2,c.ResAddress3,c.ResCity " _
                        & " from accounts a  " _
                        & " inner join customer c" _
                        & " on a.branchcode=" & mBranchCode &
                        " and a.customernumber = c.code" _
                        & " and a.status <>9 and c.status <> 9 and a.authorised=0 and c.authorised=0 " _
                        & " and a.basetype=" & mBaseType _
                        & " and a.acno between " & fromACNo & " and " & ToAcNo _
                        & " and a.openingdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                        & "' inner join accounttype at on a.basetype = at.basetype" _
                        & " and a.actype= at.code and a.currencycode = at.currencycode " _
                        & " where c.code not in (select distinct custid from CustomerDocReceived where " & GetIsNullForSQL() & "(status,0) <> 9) "

            Return OpenDataTable(GenSql, "accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKYCDetailsPendlingRecords", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Finds customers in a branch, base type, code range and opening-date range for whom at least
    ''' one mandatory KYC field is null. The mandatory fields come from CustomerKYCPara for the
    ''' customer base type.
    ''' </summary>
    Public Function GetKYCDetailsPendlingRecordsMHC(ByVal mBranchCode As Integer, ByVal fromcustno As Double, ByVal TocustnoNo As Double, ByVal pCustBaseType As Short, ByVal mWorkingDate As Date, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
        Dim GenSql As String = ""
        Dim dt As DataTable
        Dim dtKYC As DataTable
        Dim KYCCondition As New StringBuilder
        Try
            ' Loads the mandatory fields with their table and field names. FieldDescr overrides
            ' the generic FieldDescription when present.
            dt = OpenDataTable("select c.TableCode,C.FieldCode,t.TableName,t.FieldName," & GetIsNullForSQL() & "(c.FieldDescr,t.FieldDescription) as FieldDescription" _
                               & " from CustomerKYCPara c, " _
                              & " TableAndFieldNames  t where c.TableCode=t.TableNumber and c.FieldCode=t.FieldNumber" _
                              & " and c.Mandatary=1 and c.CustBaseType=" & pCustBaseType _
                              & " order by t.tablenumber,t.FieldNumber", "", True)
            ' With no mandatory fields configured, a new empty DataTable with no columns is
            ' returned and the customer query never runs.
            If dt.Rows.Count = 0 Then Return New DataTable

            ' Only fields from CUSTOMER, KYCDETAILS and CUSTADDITIONALINFO become conditions,
            ' because those are the only tables the main query joins. For example, mandatory rows
            ' CUSTOMER.X and KYCDETAILS.Y produce "CUSTOMER.X is null or KYCDETAILS.Y is null".
            For Each dr As DataRow In dt.Rows
                Select Case dr("TableName").ToString.ToUpper
                    Case "CUSTOMER", "KYCDETAILS", "CUSTADDITIONALINFO"
                        If KYCCondition.Length = 0 Then
                            KYCCondition.Append(dr("TableName").ToString & "." & dr("FieldName") & " is null ")
                        Else
                            KYCCondition.Append(" or " & dr("TableName").ToString & "." & dr("FieldName") & " is null ")
                        End If
                End Select
            Next


            ' KYCDETAILS and CUSTADDITIONALINFO are left-joined. A customer with no row in either
            ' table therefore has nulls in those fields and counts as missing them.
            GenSql = " select customer.Name,customer.ResAddress1,customer.Resaddress2,customer.ResAddress3,customer.ResCity,customer.code,customer.basetype " _
                       & " from customer" _
                       & " left outer join KYCDETAILS on customer.code=KYCDETAILS.code " _
                       & " left outer join CUSTADDITIONALINFO on customer.code=CUSTADDITIONALINFO.code " _
                        & " where customer.branchcode=" & mBranchCode &
                        " and customer.status <> 9 and customer.authorised=0" _
                        & " and customer.basetype=" & pCustBaseType _
                        & " and customer.code between " & fromcustno & " and " & TocustnoNo _
                        & " and customer.opendate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "


            ' If every mandatory field belongs to another table, the condition stays empty and
            ' every customer in the range is returned.
            If KYCCondition.ToString.Length <> 0 Then
                GenSql = GenSql & " and (" & KYCCondition.ToString & ") "
            End If
            dtKYC = OpenDataTable(GenSql, "accounts", True)
            Return dtKYC
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKYCDetailsPendlingRecords", gModuleName, True)
        End Try

    End Function


    ''' <summary>
    ''' Returns each outward cheque return in the date range for accounts that had more than
    ''' NoOfTimes returns in that range. For example, with NoOfTimes 2, an account with three
    ''' returns gives three rows and an account with two returns gives none.
    ''' </summary>
    Public Function GetFrequentChequeReturnLetter(ByVal mBranchCode As Integer, ByVal fromACNo As Double, ByVal ToAcNo As Double, ByVal mBaseType As Short, ByVal mWorkingDate As Date, ByVal FromDate As Date, ByVal ToDate As Date, ByVal NoOfTimes As Short) As DataTable
        Dim GenSql As String = ""
        Try
            ' The count subquery checks all outwardreturn rows, while the outer joins still apply
            ' the branch, base type, account range, status and authorised filters.
            GenSql = " select at.alphacode,a.acno,c.Name,c.ResAddress1,c.Resaddress2,c.ResAddress3,c.ResCity " _
                        & ",o.trndate,o.clearingdate,o.chequeno,o.amount ,o.chequedate" _
                        & " from accounts a  " _
                        & " inner join customer c" _
                        & " on a.branchcode=" & mBranchCode &
                        " and a.customernumber = c.code" _
                        & " and a.status <>9 and c.status <> 9 and a.authorised=0 and c.authorised=0 " _
                        & " and a.basetype=" & mBaseType _
                        & " and a.acno between " & fromACNo & " and " & ToAcNo _
                        & " inner join accounttype at on a.basetype = at.basetype" _
                        & " and a.actype= at.code and a.currencycode = at.currencycode " _
                        & " inner join outwardreturn o on o.acno =a.acno " _
                     & " where o.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                                           & "' and o.acno in" _
                                           & "(select acno from outwardreturn where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                                           & "' group by acno having count(*) >" & NoOfTimes _
                                           & ") " _
                                           & " order by o.acno,o.trndate "
            Return OpenDataTable(GenSql, "accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKYCDetailsPendlingRecords", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists salary-deduction instalments in LoanPaymentFromSalaryDue that are not marked received
    ''' (ReceivedInd null or not 1). They are filtered by instruction amount range, due WorkingDate
    ''' range, branch and loan account range, and ordered by employer code so that rows for one
    ''' employer stay together.
    ''' </summary>
    Public Function GetPaymentNotRecSalaryInstr(mFromAmount As Decimal, mToAmount As Decimal, ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long)
        Dim GenSql As String = ""
        Try
            ' The users and cities left joins attach to d and l respectively. The instalment still
            ' appears when the receiving operator or the employer city code has no match, with
            ' those columns null.
            GenSql = "select a.acno, a.name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPhone2,C.ResPin" _
                    & ",l.EmployerName,l.EmployerAdd1,l.EmployerAdd2,l.EmployerAdd3,cities.Name as EmployerCity" _
                    & ",l.EmployerPincode,l.MarkDate,  " _
                    & " d.AutoNo,d.BranchCode,d.LoanAcNo,d.InstructionAmount,d.InstDate,d.DueInst,d.PaidInst,d.InstAmount" _
                    & ",d.WorkingDate as DueDate,d.ReceivedInd,d.ReceivedOpr,d.ReceivedCrDr,d.RefAuto,d.RefBranchCode,d.RefDate" _
                    & ", u.AlphaCode as ReceivedAlpha,d.employercode " _
                    & " from LoanPaymentFromSalaryDue d" _
                    & " left outer join users u on d.ReceivedOpr=u.code " _
                    & " , Accounts a, Customer c, LoanPaymentFromSalary l" _
                    & " left outer join cities on l.EmployerCity=cities.code " _
                    & " where l.AutoNo=d.InstructionAuto and l.Status<>9" _
                    & " and d.Loanacno=a.acno and a.customernumber=c.code " _
                    & " and d.InstructionAmount between " & mFromAmount & " and " & mToAmount _
                    & " and d.WorkingDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) _
                    & "' and a.BranchCode=" & mbranchcode & " and a.acno between " & mFromAcNo & " and " & mToAcNo _
                    & " and " & GetIsNullForSQL() & "(d.ReceivedInd,0)<>1 and " & GetIsNullForSQL() & "(a.status,0) <> 9 Order by d.employercode"

            Return OpenDataTable(GenSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPaymentNotRecSalaryInstr", gModuleName, True)
        End Try
    End Function


End Class
