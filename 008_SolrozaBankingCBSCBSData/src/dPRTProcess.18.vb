' Builds read-only report queries for bank operations and returns each result as a DataTable from
' OpenDataTable. Every method assembles its SQL text from its parameters, then opens it once.
' Several methods choose the transaction source by date: DailyTransactions when the requested date
' matches the working date, otherwise a monthly table from GetTrnMonthTableName or MonthlytrnView.
' Calls share no state beyond inherited members such as TableName, gModuleName and strLang. Any
' exception comes back wrapped by basGen.LANVOVEXError with the method's name.
Imports System.Data
Imports System.Text

Imports Solroza.Banking.CBS.Enums

Partial Public Class dPRTProcess
    Inherits clsCommon
    ''' <summary>
    ''' Returns interest-rate rows for accounts in a branch and account range whose rate changed.
    ''' The accounts must hold more than one intratemaster row of the same rate type created on or
    ''' before pEnDate, and at least one row created between pStDate and pEnDate. Rows are joined to
    ''' the account and customer for the address block.
    ''' </summary>
    Public Function InterestRateChangeAdvice(ByVal pBranchCode As Integer, ByVal pStAcNo As Double, ByVal pEnAcno As Double,
                                            ByVal pStDate As DateTime, ByVal pEnDate As DateTime, ByVal pCloseInd As Short, ByVal pRateType As EnumClass.InterestRateTypeEnum) As DataTable
        Dim dt As DataTable
        Dim strSQL As String
        Dim strRateType As String
        Try
            ' A rate type of zero or less adds no filter, so every rate type is returned.
            ' strRateType stays Nothing, and concatenation adds no text.
            If pRateType > 0 Then
                strRateType = " and i.ratetype=" & CInt(pRateType) & " "
            End If
            ' Worked case: an account with rows created in January and in June, and the range
            ' covering June, passes both subqueries. An account with only one intratemaster row
            ' fails the "count(Acno) > 1" test and is dropped.
            strSQL = "Select a.acno, a.name as acname, a.CustomerNumber, c.pan, " & _
                       " c.ResAddress1,c.ResAddress2, c.ResAddress3, c.ResCity, c.ResPin, " & _
                        dbHelper.GetFieldNames("intratemaster", "i") & _
                       " From intratemaster i, Accounts A, Customer C " & _
                       " where i.acno between " & pStAcNo & " and " & pEnAcno & strRateType & " and a.branchcode=" & pBranchCode & " and a.acno in (Select Acno from intratemaster where ratetype=i.ratetype and branchcode=" & pBranchCode & " and acno between " & pStAcNo & " and " & pEnAcno & " and creationdate <= '" & GetDateStringForSQL(pEnDate, False) & "' " & _
                       "Group by Acno having count(Acno) > 1) " & _
                       " and a.acno in (Select Acno from intratemaster Where creationdate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "') " & _
                       " and i.acno=a.acno and a.customernumber=c.code "
            ' With pCloseInd = 0, accounts with status 9 are left out. Any other value keeps them.
            If pCloseInd = 0 Then
                strSQL = strSQL & " and " & GetIsNullForSQL() & "(a.status,0)<>9 "
            End If
            ' Within each account, the row with the highest auto comes first.
            strSQL = strSQL & " order by a.acno asc, i.auto desc"
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InterestRateChangeAdvice", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Lists locker rent postings for a locker-number range in one branch. Each posting is joined
    ''' to its account, customer and the matching transaction, which supplies the
    ''' Cash/Clearing/Transfer label.
    ''' </summary>
    Public Function GetLockerRentReceipt(ByVal StLockerNo As Integer, ByVal EndLockerNo As Integer, ByVal FromDate As Date _
                                   , ByVal ToDate As DateTime, ByVal WorkingDate As Date, ByVal pBranchCode As Integer) As DataTable

        ''FromDate,ToDate parameter used to fetch from month table
        '' WorkingDate parametr used to fetch data from daily t.rn
        Dim dt As DataTable
        Dim strsql As String
        Try
            ' The daily table is used only when both bounds equal WorkingDate. If FromDate is one
            ' day earlier and ToDate equals WorkingDate, the else branch reads MonthlytrnView
            ' instead.
            If FromDate = WorkingDate And ToDate = WorkingDate Then

                strsql = " select a.CustomerNumber,a.Name as AccountName,L.TrnDate,L.Acno,L.LockerType,L.LockerNumber as LockerNo ,L.Amount as RentPaid,L.PeriodFrom,L.PeriodTo," & _
                         GetIsNullForSQL() & "(L.PenalAmount,0) as PenalAmount," & GetIsNullForSQL() & "(L.ServiceTaxAmount,0) as ServiceTaxAmount " & _
                         " , case when d.crdr = 1 then 'Cash' when crdr = 2 then 'Clearing' else 'Transfer' end as TrnType,LA.RefAcNo " & _
                         " from TrnLocker L inner join LockerAccount LA on L.Acno = LA.acno, Accounts a ,customer c, dailytransactions d  WHERE d.auto = l.auto and d.acno = l.acno and " & _
                         "L.acno = a.acno and  a.CustomerNumber = c.code  and " & GetIsNullForSQL() & "(a.status,0) <>9  " & _
                         " and L.lockernumber between " & StLockerNo & " and " & EndLockerNo & " " & _
                         " and L.branchcode = " & pBranchCode & " " & _
                         "and L.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                         " order by L.LockerType,L.LockerNumber "

            Else
                ' This query is the same as the daily one except for the transaction source, so
                ' any column change must be made in both branches.
                strsql = " select a.CustomerNumber,a.Name as AccountName,L.TrnDate,L.Acno,L.LockerType,L.LockerNumber as LockerNo ,L.Amount as RentPaid,L.PeriodFrom,L.PeriodTo," & _
                          GetIsNullForSQL() & "(L.PenalAmount,0) as PenalAmount," & GetIsNullForSQL() & "(L.ServiceTaxAmount,0) as ServiceTaxAmount " & _
                          " , case when d.crdr = 1 then 'Cash' when crdr = 2 then 'Clearing' else 'Transfer' end as TrnType,LA.RefAcNo " & _
                         " from TrnLocker L inner join LockerAccount LA on L.Acno = LA.acno, Accounts a ,customer c ,MonthlytrnView  d  WHERE d.auto = l.auto and d.acno = l.acno and " & _
                         "L.acno = a.acno and  a.CustomerNumber = c.code  and " & GetIsNullForSQL() & "(a.status,0) <>9  " & _
                         " and L.lockernumber between " & StLockerNo & " and " & EndLockerNo & " " & _
                         " and L.branchcode = " & pBranchCode & " " & _
                         "and L.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                         " order by L.LockerType,L.LockerNumber "

            End If

            ' The row order is locker type, then locker number, which groups receipts by locker.
            dt = OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetLockerRentReceipt", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Runs in two modes. With mTDBatchNo = 0 it lists the batch numbers and accounts posted in
    ''' CFATransactions on mdate for branch brcode. With a non-zero batch it returns the detail legs
    ''' of that batch.
    ''' </summary>
    Public Function GetBorrowingTrnList(ByRef blndata As Boolean, ByVal brcode As Integer, ByVal mdate As Date, ByVal WorkingDate As Date _
                                        , Optional ByVal mTDBatchNo As Integer = 0) As DataTable
        Dim dt As DataTable
        Dim strsql As String
        Try
            strsql = ""
            ' In batch mode, brcode is not used. The batch number alone selects the rows.
            If mTDBatchNo <> 0 Then
                ' When mdate equals WorkingDate the legs come from DailyTransactions. Any other
                ' date reads the monthly table that GetTrnMonthTableName returns for mdate.
                If WorkingDate = mdate Then
                    ' Both sides must be authorised = 1 and status = 0. The batch's CFA row is
                    ' repeated on every matching leg.
                    strsql = "Select C.TrnDate, C.BranchCode, C.Acno, C.BorrowerAcNo, C.RBIAcNo, C.CurrentAcNo, C.TrnAmount, c.ChqDate as AdviceDate, " & _
                                                        " C.DrawalNo, C.DemandNoteNo, D.Acno as TrnAcno, D.Amount, D.Particulars, D.Actype, D.ScrollId, C.TDBatchNumber" & _
                                                        ", A.Name from cfatransactions c, DailyTransactions  d , Accounts A where c.tdbatchnumber = d.tdbatchnumber " & _
                                                        "And d.authorised = 1 And c.authorised = 1 And d.status = 0 and c.status = 0 and a.acno = d.acno " & _
                                            "and C.TDBatchNumber = " & mTDBatchNo & _
                                                        " order by D.Auto"

                Else
                    strsql = "Select C.TrnDate, C.BranchCode, C.Acno, C.BorrowerAcNo, C.RBIAcNo, C.CurrentAcNo, C.TrnAmount, c.ChqDate as AdviceDate, " & _
                                                        " C.DrawalNo, C.DemandNoteNo, D.Acno as TrnAcno, D.Amount, D.Particulars, D.Actype, D.ScrollId, C.TDBatchNumber " & _
                                                        ", A.Name from cfatransactions c, " & GetTrnMonthTableName(mdate, True) & _
                                            " d, Accounts A  where c.tdbatchnumber = d.tdbatchnumber " & _
                                                        "And d.authorised = 1 And c.authorised = 1 And d.status = 0 and c.status = 0 and A.Acno = d.acno " & _
                                                        "and C.TDBatchNumber = " & mTDBatchNo & _
                                                        " order by D.Auto"
                End If

            Else
                ' List mode filters by account branch through Accounts and sorts by batch and
                ' account, so each batch's accounts appear together.
                strsql = " select C.TDBatchNumber, C.Acno, a.Name from CFATransactions c, Accounts a " & _
                         " WHERE c.acno = a.acno and c.TrnDate = '" & GetDateStringForSQL(mdate, False) & "'" & _
                         " And A.BranchCode =" & brcode & " Order by C.TDBatchNumber , C.Acno"

            End If
            dt = OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBorrowingTrnList", gModuleName, True)
        End Try
        Return dt

    End Function
    ''' <summary>
    ''' Returns closed accounts (status 9 with a closing date in range) for an account-number range,
    ''' with customer address and account type. AdvLoan adds limit details from limitaccount.
    ''' </summary>
    Public Function GetAcCloseCertificate(ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFromCloseDate As DateTime,
                                         ByVal pToCloseDate As DateTime, Optional AdvLoan As Boolean = False) As DataTable
        Dim dt As DataTable = Nothing
        Dim strSQL As String
        Try
            ' The non-loan query returns blank placeholders under the loan column names, so a
            ' caller can read SECNATURE, LimitNature, Amount and SanctionDate in either mode.
            ' VRegNo exists only in the loan result.
            If Not (AdvLoan) Then
                strSQL = "SELECT at.AlphaCode,at.accountname,'' as SECNATURE,'' as LimitNature,'' as Amount,'' as SanctionDate, " & _
                         "a.AcNo,a.ClosingDate,c.Name AS CustName,c.ResAddress1,c.ResAddress2," & _
                         "c.ResAddress3,c.ResCity,c.ResPin " & _
                         "FROM Accounts a,Customer c,accounttype AT " & _
                         "  WHERE a.CustomerNumber=c.Code AND " & _
                         GetIsNullForSQL() & "(a.Status,0) = 9  AND" & _
                         " (a.ClosingDate IS NOT NULL AND a.ClosingDate BETWEEN '" & _
                         GetDateStringForSQL(pFromCloseDate, False) & "' AND '" & GetDateStringForSQL(pToCloseDate, False) & _
                         "') " & _
                         " AND (a.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & _
                         ") and a.actype = at.code and a.currencycode = at.currencycode ORDER BY a.AcNo "

            Else
                ' Only limitaccount rows whose TodAtInt is null or 0 are joined. An account with
                ' several such limit rows appears once per row.
                strSQL = "SELECT at.AlphaCode,at.accountname, la.LimitNature, La.Amount,La.SanctionDate, a.AcNo,a.ClosingDate,c.Name AS CustName,c.ResAddress1,c.ResAddress2," & _
                               "c.ResAddress3,c.ResCity,c.ResPin, " & _
                               " (select descr from securitynature where code = la.SecurityCode  and langid = " & strLang.ToUpper & ") as SECNATURE,  " & _
                               " (select top 1 ValueV from securitydata where Securitybasecode = 19 and acno = a.acno and branchcode = a.branchcode and fieldNumber = 7 and  " & _
                               GetIsNullForSQL() & "(status,0)  <> 9) as VRegNo  " & _
                               " FROM Accounts a,Customer c ,limitaccount La,accounttype AT " & _
                               " WHERE a.CustomerNumber=c.Code AND " & _
                               GetIsNullForSQL() & "(a.Status,0) = 9  AND" & _
                               " (a.ClosingDate IS NOT NULL AND a.ClosingDate BETWEEN '" & _
                               GetDateStringForSQL(pFromCloseDate, False) & "' AND '" & GetDateStringForSQL(pToCloseDate, False) & _
                               "') " & _
                               " AND (a.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & _
                               ") and la.AcNo=a.Acno " & _
                               " and " & GetIsNullForSQL() & "(la.TodAtInt,0) = 0 and a.actype = at.code and a.currencycode = at.currencycode ORDER BY a.AcNo "
            End If

            ' An empty table name is passed here, unlike the methods that pass TableName.
            dt = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAcCloseCertificate", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Builds remittance advice rows for one transaction date and account range. voucherType
    ''' chooses the query shape, summary chooses between detail rows (0) and per-account totals (1),
    ''' and CrdrType narrows by CrDr.
    ''' </summary>
    Public Function GetAdviceMessage(ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFromCloseDate As DateTime,
                                          ByVal WorkingDate As Date, ByVal voucherType As Short, Optional CrdrType As Integer = 0, Optional ByVal summary As Integer = 0) As DataTable
        Dim strCrdr As String
        Dim dt As DataTable = Nothing
        Dim strSQL As String
        Dim sqlstr As StringBuilder = New StringBuilder()
        strSQL = ""
        ' CrdrType 1 keeps CrDr up to 3, and 2 keeps CrDr above 3. Any other value leaves strCrdr
        ' Nothing, which adds no filter.
        If CrdrType = 1 Then
            strCrdr = " and d.Crdr <=3  "
        ElseIf CrdrType = 2 Then
            strCrdr = " and d.Crdr > 3  "
        End If
        Try
            ' strSQL holds a table name here, not a query. The query text is built in sqlstr.
            strSQL = "DailyTransactions"
            ' A date before WorkingDate switches to that date's monthly table. A date equal to or
            ' after WorkingDate stays on DailyTransactions.
            If pFromCloseDate < WorkingDate Then
                strSQL = GetTrnMonthTableName(pFromCloseDate, True)
            End If
            Select Case voucherType
                ' voucherType 4 selects transactions whose stored VoucherType is 20. The Case Else
                ' branch below selects stored VoucherType 4.
                Case 4
                    Select Case summary
                        Case 0
                            ' The remit details are matched on branch, date, auto and account
                            ' together. Only status 0, authorised rows are kept.
                            sqlstr.Append("select d.CrDr, a.acno,a.name,D.TrnDate,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin,D.Auto,D.Amount,D.Particulars,f.RemBranchCode,F.MTAcNo,f.BCRemarks RemBranchName,F.Favouring,F.ScheduleNumber ")
                            sqlstr.Append(" from " & strSQL & " d,accounts a,customer c,trnremitdetails f ")
                            sqlstr.Append(" where d.acno = a.acno And a.customernumber = c.code and d.branchcode = f.branchcode and d.trndate = f.trndate  and d.auto = f.auto and d.acno = f.acno  ")
                            sqlstr.Append(" and D.VoucherType in (20) and d.trndate= '" & GetDateStringForSQL(pFromCloseDate, False) & "'")
                            sqlstr.Append(" AND d.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo)
                            sqlstr.Append(" And " & GetIsNullForSQL() & "(D.Status,0) = 0 and " & GetIsNullForSQL() & "(D.Authorised,0) = 1 " & strCrdr)
                            sqlstr.Append(" Order by D.AcNo ")
                        Case 1
                            ' The total sums D.Amount per account over the same filters as the
                            ' detail query.
                            sqlstr.Append("select a.acno,a.name,sum(D.Amount) amount ")
                            sqlstr.Append(" from " & strSQL & " d,accounts a,customer c,trnremitdetails f ")
                            sqlstr.Append(" where d.acno = a.acno And a.customernumber = c.code and d.branchcode = f.branchcode and d.trndate = f.trndate  and d.auto = f.auto and d.acno = f.acno  ")
                            sqlstr.Append(" and D.VoucherType in (20) and d.trndate= '" & GetDateStringForSQL(pFromCloseDate, False) & "'")
                            sqlstr.Append(" AND d.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo)
                            sqlstr.Append(" And " & GetIsNullForSQL() & "(D.Status,0) = 0 and " & GetIsNullForSQL() & "(D.Authorised,0) = 1 " & strCrdr)
                            sqlstr.Append(" group by a.acno,a.name ")
                            sqlstr.Append(" Order by A.AcNo ")

                    End Select

                Case 2

                    ' The constituent bank join is a left outer join, so a draft with no matching
                    ' bank still appears with null address columns.
                    sqlstr.Append(" select D.CrDr, D.acno,D.Trndate,Tr.RemConstituentBankCode,Tr.RemConstituentBranchCode,D.ChequeNumber,D.ChequeAlpha,D.Amount,A.Name,Tr.Favouring, ")
                    sqlstr.Append(" CB.Address1,CB.Address2,CB.Address3,CB.Pin,D.Particulars ")
                    sqlstr.Append(" from " & strSQL & " D,Accounts A ,TrnRemitDetails Tr left outer join constituentbank CB on Tr.RemConstituentBankCode = BankCode ")
                    sqlstr.Append(" where D.AcNo = TR.AcNo And D.Auto = Tr.Auto ")
                    sqlstr.Append(" and D.acno = A.Acno and TR.SubtrCode='DD' ")
                    sqlstr.Append(" AND D.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo)
                    sqlstr.Append(" and D.TrnDate = '" & GetDateStringForSQL(pFromCloseDate, False) & "'")
                    ' This branch already limits CrDr to below 4. Combined with CrdrType = 2 (CrDr
                    ' above 3), it returns no rows.
                    sqlstr.Append(" And " & GetIsNullForSQL() & "(D.Status,0) = 0 and " & GetIsNullForSQL() & "(D.Authorised,0) = 1 and D.CrDr < 4 " & strCrdr)
                    sqlstr.Append(" Order by D.AcNo,D.ChequeNumber ")
                Case 3
                    sqlstr.Append(" select d.CrDr, D.acno,D.Trndate,Tr.RemConstituentBankCode,Tr.RemConstituentBranchCode,D.ChequeNumber,D.Amount,A.Name,Tr.Favouring ")
                    sqlstr.Append(" from " & strSQL & " D,TrnRemitDetails Tr,Accounts A ")
                    sqlstr.Append(" where D.AcNo = TR.AcNo And D.Auto = Tr.Auto ")
                    sqlstr.Append(" and D.acno = A.Acno and TR.SubtrCode='DD' ")
                    sqlstr.Append(" AND D.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo)
                    sqlstr.Append(" and D.TrnDate = '" & GetDateStringForSQL(pFromCloseDate, False) & "'")
                    ' This mirrors case 2 for CrDr above 3, without the bank address join.
                    ' Combined with CrdrType = 1 it returns no rows.
                    sqlstr.Append(" And " & GetIsNullForSQL() & "(D.Status,0) = 0 and " & GetIsNullForSQL() & "(D.Authorised,0) = 1 and D.CrDr > 3 " & strCrdr)
                    sqlstr.Append(" Order by D.AcNo,D.ChequeNumber ")
                Case Else
                    Select Case summary
                        Case 0
                            sqlstr.Append("select d.CrDr, a.acno,a.name,d.TrnDate,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin,D.Auto,D.Amount,D.Particulars,F.Favouring,F.ScheduleNumber,f.BCRemarks RemBranchName ")
                            sqlstr.Append(" from " & strSQL & " d,accounts a,customer c,trnremitdetails f  ")
                            ' This detail query applies no status or authorised filter, unlike the
                            ' voucherType 4 branch.
                            sqlstr.Append(" where d.acno = a.acno And a.customernumber = c.code and d.branchcode = f.branchcode and d.trndate = f.trndate  and d.auto = f.auto and d.acno = f.acno and D.VoucherType in (4) and d.trndate= '" & GetDateStringForSQL(pFromCloseDate, False) & "'")
                            sqlstr.Append(" AND d.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & strCrdr)
                            sqlstr.Append(" Order by D.AcNo ")
                        Case 1
                            sqlstr.Append("select a.acno,a.name,sum(D.Amount) Amount ")
                            ' The total here joins no remit details, so it sums every VoucherType
                            ' 4 transaction in the range.
                            sqlstr.Append(" from " & strSQL & " d,accounts a,customer c ")
                            sqlstr.Append(" where d.acno = a.acno And a.customernumber = c.code and D.VoucherType in (4) and d.trndate= '" & GetDateStringForSQL(pFromCloseDate, False) & "'")
                            sqlstr.Append(" AND d.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & strCrdr)
                            sqlstr.Append(" group by a.acno,a.name ")
                            sqlstr.Append(" Order by a.AcNo ")

                    End Select
            End Select
            ' The table name passed is empty, as in GetAcCloseCertificate.
            dt = OpenDataTable(sqlstr.ToString, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAdviceMessage", gModuleName, True)
        Finally
            ' sqlstr is cleared in Finally, after ToString has already been consumed or the
            ' exception raised.
            sqlstr = Nothing
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' The date bounds arrive as Object and go through CDate. A value that cannot convert throws,
    ''' and the Catch rethrows it through LANVOVEXError.
    ''' </summary>
    Public Function GetDataForIBCMemo(ByVal mOwnOther As Integer, ByVal mfromIccNo As Integer, ByVal mToIccNo As Integer, ByVal mfromIBCType As Integer, ByVal mToIBcType As Integer, ByVal mFromBrCode As Integer, ByVal mToBranchCode As Integer, ByVal mFromIbcDate As Object, ByVal mToIbcDate As Object, ByVal mFromBillAmt As Decimal, _
                                           ByVal mToBillAmt As Decimal, ByVal mBranchCode As Integer) As DataTable
        ' mOwnOther picks the receiving-party filter, and every variant keeps only rows with a
        ' null or single-space RemmittanceDate, status not 9 and the given branch. Values other
        ' than 1 to 4 leave strsql as the empty string set below.
        Dim dt As DataTable
        Dim strsql As String
        Try
            strsql = ""
            ' Case 1 joins Branchmaster on recbranch and applies the branch-code bounds to it.
            If mOwnOther = 1 Then
                strsql = "select * from ibc i ,billscontrol  c ,Branchmaster b where i.IBCtype=c.code  and b.Code = i.recbranch  and ibcnumber between " & mfromIccNo & " and  " & mToIccNo & " and ibctype between " & mfromIBCType & " and " & mToIBcType & " and billamount between " & mFromBillAmt & " and " & mToBillAmt & " and b.code  between " & mFromBrCode & " and " & mToBranchCode & " and i.ibcDate between '" & GetDateStringForSQL(CDate(mFromIbcDate), False) & "' And '" & GetDateStringForSQL(CDate(mToIbcDate), False) & "'  And (i.RemmittanceDate is Null or i.RemmittanceDate=' ') and i.status<>9 and i.Branchcode = " & mBranchCode
            ElseIf mOwnOther = 2 Then
                ' Case 2 joins BankMaster on recbank, reusing the same branch-code parameters as
                ' bank-code bounds.
                strsql = "select * from ibc i ,billscontrol  c ,BankMaster b where i.IBCtype=c.code  and b.Code = i.recbank  and ibcnumber between " & mfromIccNo & " and  " & mToIccNo & " and ibctype between " & mfromIBCType & " and " & mToIBcType & " and billamount between " & mFromBillAmt & " and " & mToBillAmt & " and b.code  between " & mFromBrCode & " and " & mToBranchCode & " and i.ibcDate between '" & GetDateStringForSQL(CDate(mFromIbcDate), False) & "' And '" & GetDateStringForSQL(CDate(mToIbcDate), False) & "'  And (i.RemmittanceDate is Null or i.RemmittanceDate=' ') and i.status<>9   and i.Branchcode = " & mBranchCode
            ElseIf mOwnOther = 3 Then
                ' Case 3 joins no master table and ignores the branch-code bounds, using a fixed
                ' recbank range instead.
                strsql = "select * from ibc i ,billscontrol  c  where i.IBCtype=c.code   and ibcnumber between " & mfromIccNo & " and  " & mToIccNo & " and ibctype between " & mfromIBCType & " and " & mToIBcType & " and billamount between " & mFromBillAmt & " and " & mToBillAmt & " and i.recbank  between 1 and 999999  and i.ibcDate between '" & GetDateStringForSQL(CDate(mFromIbcDate), False) & "' And '" & GetDateStringForSQL(CDate(mToIbcDate), False) & "'  And (i.RemmittanceDate is Null or i.RemmittanceDate=' ') and i.status<>9   and i.Branchcode = " & mBranchCode
            ElseIf mOwnOther = 4 Then
                ' Case 4 matches recbank against one fixed value and also ignores the branch-code
                ' bounds.
                strsql = "select * from ibc i ,billscontrol  c  where i.IBCtype=c.code   and ibcnumber between " & mfromIccNo & " and  " & mToIccNo & " and ibctype between " & mfromIBCType & " and " & mToIBcType & " and billamount between " & mFromBillAmt & " and " & mToBillAmt & " and i.recbank=999988 and i.ibcDate between '" & GetDateStringForSQL(CDate(mFromIbcDate), False) & "' And '" & GetDateStringForSQL(CDate(mToIbcDate), False) & "'  And (i.RemmittanceDate is Null or i.RemmittanceDate=' ') and i.status<>9   and i.Branchcode = " & mBranchCode
            End If
            ' Every variant returns all columns via select *, so the column set differs between
            ' cases 1, 2 and 3/4.
            dt = OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDataForIBCMemo", gModuleName, True)
        End Try
        Return dt
    End Function

End Class
