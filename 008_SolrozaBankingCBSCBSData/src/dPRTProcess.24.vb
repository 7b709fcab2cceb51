' Builds the SQL behind branch letters, reminders and schedules, and returns the result rows as
' tables for the callers that print them. Each function takes a branch or account range, bill
' bounds and a date range, turns them into WHERE conditions, and passes the text to OpenDataTable
' or OpenParamTable. The first region writes the values straight into the SQL text, with dates
' formatted by GetDateStringForSQL and the null-replacement function name taken from
' GetIsNullForSQL. The second region passes its values as @p placeholders and shares one address
' column list. Any exception is wrapped by LANVOVEXError with the function name and thrown again.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Common


Partial Public Class dPRTProcess
    Inherits clsCommon

#Region "Loan Processing"

    ''' <summary>
    ''' Pairs each schedule row p with the next serial n of the same account and keeps pairs whose
    ''' amounts differ by at least 1, where n falls in the date range and is not the account's last
    ''' instalment. Example: serial 4 is 1000 and serial 5 is 1200, dated in range, and the maximum
    ''' serial is 12, so the row has PrvInstAmt 1000 and NxtInstAmt 1200. If serial 5 were the
    ''' maximum, there would be no row.
    ''' </summary>
    Public Function GetInstallemntAmountChangeLetter(ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long, ByVal pSendEmployer As Short) As Object
        Dim vSQL As String = ""
        Dim vEmployer As String
        vEmployer = String.Empty
        Try
            ' An inner join keeps only accounts that have an active salary-payment instruction
            ' (IsActive 1, Status not 9). The left outer join keeps every account and leaves the
            ' employer columns null when there is no such instruction.
            If pSendEmployer = 1 Then
                vEmployer = " inner join "
            Else
                vEmployer = " left outer join "
            End If

            ' abs(p.Amount-n.Amount) >= 1 drops differences smaller than one unit, so 1000.00
            ' against 1000.50 gives no row. ON clauses can only use tables in their own join
            ' chain, so the salary and cities joins must stay attached to Accounts a.
            vSQL = "select a.acno, a.name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPhone2,C.ResPin," & _
            "l.EmployerName,l.EmployerAdd1,l.EmployerAdd2,l.EmployerAdd3,cities.Name as EmployerCity,l.EmployerPincode,l.MarkDate   " & _
            ",p.Amount PrvInstAmt,p.InstalmentDate PrvInstDate, p.SerialNo PrvInstNo  " & _
            ",n.Amount NxtInstAmt,n.InstalmentDate NxtInstDate ,n.SerialNo NxtInstNo  " & _
            "from LoanRepaymentsSchedule p,LoanRepaymentsSchedule n, Accounts a " & vEmployer & " LoanPaymentFromSalary l on a.acno=l.LoanAcNo and l.Status<>9 and l.IsActive=1 " & _
            "left outer join cities on l.EmployerCity=cities.code  , Customer c  " & _
            "where p.Amount <> (select amount from LoanRepaymentsSchedule n1 where n1.Acno=a.Acno and n1.SerialNo=p.SerialNo+1) " & _
            " and n.SerialNo=p.SerialNo+1 and n.InstalmentDate between '" & GetDateStringForSQL(mvarStDate, False) & _
            "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
            " and p.Acno=n.Acno and p.Acno=a.Acno and abs(p.Amount-n.Amount) >= 1 " & _
            " and n.SerialNo < (select MAX(SerialNo) from LoanRepaymentsSchedule where Acno=a.Acno) " & _
            " and a.customernumber=c.code " & _
            " and a.BranchCode=" & mbranchcode & _
            " and a.acno between " & mFromAcNo & " and " & mToAcNo & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 Order by a.acno"

            ' The empty table name and the Object return type leave the caller to cast the result.
            GetInstallemntAmountChangeLetter = OpenDataTable(vSQL, "", True)

        Catch ex As Exception
            ' The True argument and the function name are passed with every wrapped error in this
            ' file, so failures can be traced to the query that raised them.
            Throw LANVOVEXError(ex, "GetInstallemntAmountChangeLetter", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists salary-payment instructions whose IsActive is 0 or null, together with the customer's
    ''' address, the loan principal, the clear balance and the employer's address. The FROM list
    ''' also holds changehistory rows dated in the range that carry table code 615, field code 10
    ''' and new value '0'.
    ''' </summary>
    Public Function GetPaymentInstructionCancellationLetter(ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long) As Object
        Dim vSQL As String = ""
        Dim vEmployer As String
        vEmployer = String.Empty

        Try

            ' City, state and country are outer-joined in a chain from the employer. A missing
            ' city therefore leaves city, state and country null but keeps the instruction row.
            vSQL = "Select a.acno,cu.code as CustNo,at.alphacode as SchemeName, a.BranchCode as mBrCode, cu.Name as mName," & _
                   "cu.ResAddress1 as madd1,cu.ResAddress2 as madd2,cu.ResAddress3 as madd3,cu.ResCity as mCity," & _
                   "cu.ResPin as mpin,cu.ResPhone1 as mphone, am.CLearBalance as bal, ld.principle as LoanAmount, " & _
                   " l.AutoNo,l.BranchCode,l.LoanAcNo,l.InstructionAmount,l.IsActive,l.MarkBy,l.MarkDate,l.Status,l.EmployerCode,l.EmployeeNo,l.NICNo,l.RefAcNo, e.EmployerName," & _
                   "e.EmployerAdd1,e.EmployerAdd2,e.EmployerAdd3,c.Name as CityName,e.EmployerPincode,s.Name as StateName," & _
                   "co.Descr as CountryName,c.code as citycode,l.RefInstructionAmount,ch.CorrDate, ch.BatchId  from changehistory ch, accounttype at, " & _
                   "loandetails ld, Accounts a, accountmaster am, Customer cu, LoanPaymentFromSalary l, employermaster e" & _
                   " left outer join cities c on e.EmployerCity=c.code left outer join states s on c.state=s.code left outer join Country co on s.CountryCode=co.code " & _
                   " where " & GetIsNullForSQL() & "(l.IsActive,0)=0 and ld.acno=a.acno and a.acno=am.acno and l.LoanAcNo=A.AcNo and A.CustomerNumber=Cu.Code " & _
                   " and ch.corrdate between '" & GetDateStringForSQL(mvarStDate, False) & _
                   "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                   " and ch.TableCode=615 and ch.FieldCode=10 and ch.NewValue='0' " & _
                   " and l.EmployerCode=e.code " & _
                   " and a.BranchCode=" & mbranchcode & _
                   " and a.acno between " & mFromAcNo & " and " & mToAcNo & _
                   " and at.code=a.actype and a.currencycode=at.currencycode " & _
                   " and " & GetIsNullForSQL() & "(l.Status,0)<>9 Order by a.acno"

            GetPaymentInstructionCancellationLetter = OpenDataTable(vSQL, "", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPaymentInstructionCancellationLetter", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads InsurancePremiumRequest rows with modeofpayment 12 and isprocess 0 whose due date is
    ''' in the range. The policy number is compared with the account range and joined to
    ''' accounts.acno for the name and address.
    ''' </summary>
    Public Function GetDisbursementDueReminder(ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long) As Object
        Dim vSQL As String = ""
        Dim pEmployer As String
        pEmployer = String.Empty

        Try

            ' Both joins are left outer, so a request whose policy number matches no account is
            ' still returned, with null name and address columns.
            vSQL = " select modeofpayment,PolicyNumber,debitaccountno,a.name,c.resaddress1,c.resaddress2," & _
                   "c.resaddress3,rescity,respin,i.premiumamount,i.duedate,i.validupto,i.remarks,i.processdate," & _
                   "i.recamount,i.isprocess  from InsurancePremiumRequest  i " & _
                   "    left outer join accounts a on i.policynumber = a.acno   left outer join customer c on a.customernumber = c.code " & _
                   " where  modeofpayment = 12 and isprocess=0 " & _
                   " and i.duedate between '" & GetDateStringForSQL(mvarStDate, False) & _
                   "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' " & _
                   " and i.policynumber between " & mFromAcNo & " and " & mToAcNo & " Order by a.acno "


            GetDisbursementDueReminder = OpenDataTable(vSQL, "", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDisbursementDueReminder", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds a certificate-style summary for each account: projected interest and principal in one
    ''' date range and amounts received in an optional second range, from the same repayment
    ''' schedule.
    ''' </summary>
    Public Function GetLoanProjectionBalanceCerti(ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long, ByVal mInterestPaidfrom As Date, ByVal mInterestPaidTo As Date) As DataTable
        Dim vSQL As String = ""
        Dim pEmployer As String
        pEmployer = String.Empty

        Try

            ' Subquery p sums interest and principleBreakup for each account over instalments with
            ' positive interest in the date range. It is an inner join, so accounts with no such
            ' instalment drop out. Example: instalments with interest 500 and 450 and breakup 2000
            ' and 2050 give interest 950 and principleBreakup 4050.
            vSQL = "select a.acno, a.name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPhone2,C.ResPin,p.interest,p.principleBreakup,p2.interestRecv,p2.principlerecv,at.Alphacode as AcTypeAlpha,L.principle " & _
                   " from Loandetails l,Accounttype at, Accounts a inner join Customer c on a.customernumber=c.code  " & _
                  " inner join (select sum(interest) interest,sum(principleBreakup) principleBreakup,acno  " & _
                  " from loanrepaymentsschedule where  " & GetIsNullForSQL() & "(interest,0) > 0 and InstalmentDate between '" & GetDateStringForSQL(mvarStDate, False) & _
                   "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and branchcode=" & mbranchcode & _
                   " and acno between " & mFromAcNo & " and " & mToAcNo & " group by acno) p on p.Acno=a.Acno  "

            ' If either paid-date bound is null, p2 gets the condition 1=2, which returns no rows.
            ' The left join then gives null interestRecv and principlerecv for every account while
            ' the result keeps the same columns.
            If IsDateNull(mInterestPaidfrom) OrElse IsDateNull(mInterestPaidTo) Then
                vSQL = vSQL & " left outer join (select sum(interestRecv) interestRecv,sum(principlerecv) principlerecv,acno  " & _
                " from loanrepaymentsschedule  where 1=2 group by acno) p2 on p2.Acno=a.Acno  "

            Else
                ' Received amounts are grouped by PaymentDate instead of InstalmentDate, so this
                ' range can differ from the projection range.
                vSQL = vSQL & " left outer join (select sum(interestRecv) interestRecv,sum(principlerecv) principlerecv,acno  " & _
                              " from loanrepaymentsschedule  where Paymentdate between '" & GetDateStringForSQL(mInterestPaidfrom, False) & _
                               "' and '" & GetDateStringForSQL(mInterestPaidTo, False) & "'  and branchcode=" & mbranchcode & _
                                " and acno between " & mFromAcNo & " and " & mToAcNo & " group by acno) p2 on p2.Acno=a.Acno  "
            End If

            ' The outer filters repeat the branch and account range that the subqueries already
            ' applied. They also join the account type for AcTypeAlpha and loandetails for the
            ' principal.
            vSQL = vSQL & " where l.acno=a.acno and a.actype=at.code and a.currencycode=at.currencycode " & _
                   " and a.BranchCode=" & mbranchcode & _
                   " and a.acno between " & mFromAcNo & " and " & mToAcNo & _
                   " and " & GetIsNullForSQL() & "(a.status,0) <> 9 Order by a.acno"

            GetLoanProjectionBalanceCerti = OpenDataTable(vSQL, "", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanProjectionBalanceCerti", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns bills with status 7 whose number, type, amount and date all fall inside the given
    ''' inclusive ranges. The date arguments are Object and go through CDate. A value CDate cannot
    ''' convert throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetDataForIBCReturnMemo(ByVal mOwnOther As Integer, ByVal mfromIccNo As Integer, ByVal mToIccNo As Integer, ByVal mfromIBCType As Integer, ByVal mToIBcType As Integer, ByVal mFromBrCode As Integer, _
           ByVal mToBranchCode As Integer, ByVal mFromIbcDate As Object, ByVal mToIbcDate As Object, ByVal mFromBillAmt As Decimal, ByVal mToBillAmt As Decimal) As DataTable
        ' The value is built once and sent as a single statement, and the rows come back under
        ' TableName.
        Dim vSQLText As String
        Try
            vSQLText = ""

            ' Every bound is inclusive because of BETWEEN, so a range with equal ends selects a
            ' single bill number, type, amount or date. select * returns the columns of both ibc
            ' and billscontrol.
            vSQLText = "select * from ibc i ,billscontrol  c  where i.IBCtype=c.code  " & _
                       " and ibcnumber between " & mfromIccNo & " and  " & mToIccNo & _
                       " and ibctype between " & mfromIBCType & " and " & mToIBcType & _
                       " and billamount between " & mFromBillAmt & " and " & mToBillAmt & _
                       " and i.ibcDate between '" & GetDateStringForSQL(CDate(mFromIbcDate), False) & "' And '" & _
                       GetDateStringForSQL(CDate(mToIbcDate), False) & "' " & _
                       " and i.status = 7  "

            ' Unlike the loan queries above, the table is named from TableName.
            GetDataForIBCReturnMemo = OpenDataTable(vSQLText, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForIBCReturnMemo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised ECS transactions (Authorised 1, Status 1) in the date range for accounts
    ''' whose deposits have intthroughecs set. Each transaction is matched to its client master row
    ''' by ECSClientAuto and to the deposit by deposit number.
    ''' </summary>
    Public Function GetECSCreditInterest(ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long) As DataTable
        Dim vSQL As String = ""
        Dim vSQL1 As String
        vSQL1 = String.Empty

        ' This runs before the Try, so an exception here reaches the caller without LANVOVEXError
        ' wrapping.
        Dim vIsNullStr As String = GetIsNullForSQL()

        Try

            ' The derived table d uses DISTINCT so that several depositmaster rows for the same
            ' account and deposit number do not repeat a transaction row.
            vSQL = " select c.acno,c.name,et.ecstransamount,ec.usernumber,ec.username,ec.userdebit,et.srno," & _
                   "et.ecsclientauto, " & _
                   " ec.destacno,ec.destsortcode,ec.destacholder,Et.ecstrnDate,et.DEPNO " & _
                   " from " & _
                   "accounts c,ecsclientmaster ec,ecstransactions et, " & _
                   " (select distinct acno,DepositNumber from depositmaster" & _
                   " where intthroughecs=1 and " & vIsNullStr & _
                   "(status,0) <> 9) d " & _
                   " Where c.acno = ec.acno and ec.acno = et.acno and c.acno = d.acno " & _
                   " and ec.auto =et.ECSClientAuto and d.depositnumber = et.depno  And " & vIsNullStr & "(c.Status, 0) <> 9 And " & _
                   vIsNullStr & "(et.Authorised, 0) = 1 And " & _
                   vIsNullStr & _
                   "(Et.Status, 0) = 1  And " & _
                   vIsNullStr & _
                   "(ec.Status, 0) <> 9 And " & _
                   vIsNullStr & _
                   "(ec.Authorised, 0) = 0  and Et.ecstrnDate between '" & GetDateStringForSQL(mvarStDate, False) & _
                   "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' and et.branchcode=" & mbranchcode & _
                   " and et.acno between " & mFromAcNo & " and " & mToAcNo & _
                   "  Order by et.acno "

            GetECSCreditInterest = OpenDataTable(vSQL, "", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetECSCreditInterest", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists inward items that are booking-authorised but not realisation-authorised, have
    ''' indicator 1 or 7 and are not yet in a batch (BatchId 0 or null). The list is ordered by type
    ''' and number for the despatch schedule.
    ''' </summary>
    Public Function GetICCDespatchedSchedule(ByVal mfromIccYear As Integer, ByVal mToIccYear As Integer, ByVal mfromIccNo As Integer, ByVal mToIccNo As Integer, ByVal mBrCode As Integer, ByVal mFromIbcDate As Object, ByVal mToIbcDate As Object, ByVal mFromBillAmt As Decimal, ByVal mToBillAmt As Decimal) As DataTable
        Dim vSQL As String
        Dim vZero As String

        Try
            vSQL = ""

            ' Despite its name, vZero holds the null-replacement function name from
            ' GetIsNullForSQL and is placed before each (column,0) pair.
            vZero = GetIsNullForSQL()

            ' An item qualifies if the drawee is on the own branch, or, when it is not, if the
            ' booking branch has NotAvailLocalClearing set to 1 or the drawee clearing branch has
            ' ClearingApplicable 0. Example: with draweeonownbranch 0, NotAvailLocalClearing 0 and
            ' ClearingApplicable 1, the item is excluded. With ClearingApplicable 0, it is
            ' included. The clearing bank is matched by the booking branch's city code.
            vSQL = "Select c.callingcode,i.icctype, i.iccnumber,i.iccdate,i.iccyear, u.alphacode as operator " & _
                   ",i.creditamount,i.draweebranchname,cb.name clgBranchName,clb.name clgbankname,i.*  from clearingbranches CB,ClearingBanks clb, icc i  " & _
                   " left outer join billscontrol c on i.icctype=c.code" & _
                   " left outer join users u on i.operator  = u.code  " & _
                   " INNER JOIN  BRANCHMASTER BR ON I.BRANCHCODE = BR.CODE  where " & vZero & _
                   "(i.isbookingauthorised,0)=1 and " & _
                    vZero & "(i.realisationauthorised ,0)=0  " & _
                   " and i.iccindicator in (1,7) " & _
                   " and cb.code = i.draweebranchcode and cb.BankCode = i.draweebankcode and clb.citycode =br.citycode and clb.code = cb.bankcode  " & _
                    " and i.branchcode =  " & _
                   mBrCode & " and (i.BatchId=0 or i.BatchId is null)  " & _
                   " and (" & vZero & "(i.draweeonownbranch,0) <> 0 OR ((" & vZero & "(BR.NotAvailLocalClearing,0)=1 or cb.ClearingApplicable = 0)  " & _
                   " AND " & vZero & "(i.draweeonownbranch,0)=0 ))  " & _
                   " and i.iccyear between " & mfromIccYear & " and  " & mToIccYear & _
                   " and i.iccnumber between " & mfromIccNo & " and  " & mToIccNo & _
                   " and i.creditamount between " & mFromBillAmt & " and " & mToBillAmt & _
                   " and i.iccDate between '" & GetDateStringForSQL(CDate(mFromIbcDate), False) & "' And '" & _
                   GetDateStringForSQL(CDate(mToIbcDate), False) & "' " & _
                   " order by i.icctype,i.iccnumber "

            ' CDate on the Object date bounds throws for values it cannot convert, and that error
            ' is wrapped below like any SQL failure.
            GetICCDespatchedSchedule = OpenDataTable(vSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetICCDespatchedSchedule", gModuleName, True)
        End Try
    End Function
#End Region

#Region "Letters written from their callers"
    ''' <summary>
    ''' The common leading columns for address letters. Each caller appends ", ...", its FROM list
    ''' and its WHERE clause, and must alias accounts as a and customer as c for these columns to
    ''' resolve.
    ''' </summary>
    Private Const LetterAddress As String = "select a.branchcode, a.acno, c.code as mcode, c.name, c.resaddress1, c.resaddress2, c.resaddress3, c.rescity, c.respin"

    ' Plain form (the letter's own query is not in the code): accounts of the branch in the
    ' account range whose interest rate rows start in the date range, with their credit grade and
    ' new first-slab rate.
    Public Function GetCreditGradeRateChange(ByVal BrCode As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date) As DataTable
        ' The values after the SQL text are listed in the same order as @p0 to @p4, so a new
        ' filter needs both a new placeholder and a new value in the matching position. An account
        ' with two rate rows starting in the range appears twice, once per IntRateMaster row.
        Try
            Return OpenParamTable(TableName, LetterAddress & ", ac.CreditGrade, i.RateType, i.StartingDate, i.Rate1" &
                " from accounts a, customer c, accountcodes ac, IntRateMaster i" &
                " where a.customernumber = c.code and ac.acno = a.acno and i.acno = a.acno and a.branchcode = @p0" &
                " and a.acno between @p1 and @p2 and i.startingdate between @p3 and @p4 and " & GetIsNullForSQL() & "(a.status,0) <> 9" &
                " order by a.acno", BrCode, mFromAcno, mToAcno, mFromDate, mToDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditGradeRateChange", gModuleName, True)
        End Try
    End Function

    ' Plain form: the nominees of accounts of the branch in the account range opened in the date
    ' range, one row per nominee.
    Public Function GetNominees(ByVal BrCode As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date) As DataTable
        Try
            ' Ordering by acno and then nomineeno keeps each account's nominees together and in
            ' sequence. Accounts with no nominee row are left out by the join in WHERE.
            Return OpenParamTable(TableName, LetterAddress & ", a.openingdate, n.nomineeno, n.name as NomineeName, n.birthdate as NomineeBirthDate" &
                " from accounts a, customer c, nominees n" &
                " where a.customernumber = c.code and n.acno = a.acno and a.branchcode = @p0" &
                " and a.acno between @p1 and @p2 and a.openingdate between @p3 and @p4 and " & GetIsNullForSQL() & "(a.status,0) <> 9" &
                " order by a.acno, n.nomineeno", BrCode, mFromAcno, mToAcno, mFromDate, mToDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNominees", gModuleName, True)
        End Try
    End Function

    ' Plain form: the auction entries (SecurityAuctionMst) of the branch in the account range
    ' with auction dates in the range, not cancelled (status 9), for the intimation to customers.
    Public Function GetGoldAuctionIntiToCust(ByVal BrCode As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date) As DataTable
        Try
            ' The branch, account range and status filters apply to the auction rows (sa), not to
            ' the account. An account's own status does not exclude its auction entries.
            Return OpenParamTable(TableName, LetterAddress & ", sa.autono, sa.AuctionDate, sa.OutstandingBalance, sa.LoanAmount, sa.SecurityValue" &
                " from SecurityAuctionMst sa, accounts a, customer c" &
                " where sa.acno = a.acno and a.customernumber = c.code and sa.branchcode = @p0" &
                " and sa.acno between @p1 and @p2 and sa.AuctionDate between @p3 and @p4 and " & GetIsNullForSQL() & "(sa.status,0) <> 9" &
                " order by a.acno", BrCode, mFromAcno, mToAcno, mFromDate, mToDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGoldAuctionIntiToCust", gModuleName, True)
        End Try
    End Function

    ' Plain form: the ECS items of the date for the sub-member's sort code that carry a return
    ' reason, with the reason text.
    Public Function GetListForSubMemberReturn(ByVal pDate As Date, ByVal pDestSortCode As String) As DataTable
        Try
            ' The left outer join keeps items whose reason code has no ECSReturnReason row, with
            ' ReasonDescr null. The isnull(e.reason,0) <> 0 condition drops items with a null
            ' reason as well as a zero reason.
            Return OpenParamTable(TableName, "select e.*, r.Descr as ReasonDescr from ecsrbifiledtl e left outer join ECSReturnReason r on e.reason = r.code" &
                " where e.ECSTransDate = @p0 and e.DestSortCode = @p1 and " & GetIsNullForSQL() & "(e.reason,0) <> 0 order by e.DestAcno", pDate, pDestSortCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSubMemberReturn", gModuleName, True)
        End Try
    End Function

#End Region

End Class
