' Data access for three tables used in TDS and interest work: TDSProjection, InterestProjection
' and TDSRatePattern. Each class inherits DataCommon, builds its SQL text by string concatenation
' and runs it through OpenDataTable, UpdateDataTable or ExecuteQuery. Interest projections are
' filled row by row with InsertRecord, can be wiped with DeleteAllRecord, and are read back by
' GetReport for one ToDate. GetAllClosedDepositForTDS writes TDSReceivable rows and stamps
' Yearlytax on depositmaster before reading the outstanding rows. dTDSProjection and
' dInterestProjection rethrow failures through LANVOVEXError, while several dTDSRatePattern
' methods return False or Nothing instead.
Option Strict Off
Option Explicit On

Imports System.Configuration

Public Class dTDSProjection
    Inherits DataCommon

    ''' <summary>
    ''' Passed with each method name to LANVOVEXError so a rethrown exception names the class it
    ''' came from.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDSProjection"
    ''' <summary>
    ''' Used by dbHelper.GetFieldNames to build the column list and as the name of the table
    ''' OpenDataTable returns.
    ''' </summary>
    Protected Const TableName As String = "TDSProjection"

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Reads the projection row of one deposit, keyed by account number and deposit number.
    ''' </summary>
    Public Function GetRecord(ByVal AcNo As Long, ByVal SerialNumber As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim rec As DataTable
            Dim Qry As String
            ' A blank or whitespace-only sQuery means the key query is built here; any other text
            ' is run exactly as the caller passed it.
            If sQuery.Trim = "" Then
                Qry = "Select  " & dbHelper.GetFieldNames(TableName) & " from TDSProjection where Acno = " & AcNo & " and depositnumber = " & SerialNumber
            Else
                Qry = sQuery
            End If
            ' The caller's dt and the table name go to OpenDataTable along with the query.
            rec = OpenDataTable(Qry, dt, TableName)
            Return rec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Inserts, updates and deletes go through UpdateDataTable according to the rows in dt.
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function DeleteAllRecord(ByVal mFromAcNo As Double, ByVal mToAcNo As Double) As Boolean
        Try
            ' BETWEEN is inclusive, so rows for both mFromAcNo and mToAcNo are removed.
            Dim Qry As String = "Delete from TDSProjection where Acno between " & mFromAcNo & " and " & mToAcNo
            ExecuteQuery(Qry)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteAllRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the TDS report for one projection date as a UNION ALL of two row sets over the
    ''' account and deposit ranges.
    ''' </summary>
    Public Function GetReport(ByVal mFromAcno As Double, _
                              ByVal mToAcno As Double, _
                              ByVal mFromDepNo As Short, _
                              ByVal mToDepNo As Short, _
                              ByVal mDate As Date) As DataTable
        Try
            Dim rec As DataTable
            Dim Qry As String
            ' First half: deposits with a TDSProjection row at ToDate = mDate, on account types
            ' with CalculateTds = 1. The customer's income-tax code supplies the slab description,
            ' limit and rate columns.
            Qry = "Select At.AccountName, A.Actype, A.BranchCode, A.Acno, D.DepositNumber , D.ReceiptNumber, A.Name, D.DepositDate, " & _
             " D.MaturityDate, D.DepositAmount, D.MaturityAmount, t.Interest, T.TDSAmount , i.descr ,i.Code,i.Limit,i.Rate,A.CustomerNumber as CustNo,D.Status,d.closingdate,d.interestRate  From " & _
             "depositmaster d, TDSProjection t , Accounts A , Accounttype at , Incometax i ,customer C where at.code = a.actype and a.acno = d.acno And  t.acno = d.acno " & _
             "And t.depositnumber = d.depositnumber and c.Code = a.CustomerNumber and c.itcode = i.code And D.Acno Between " & mFromAcno & " and " & mToAcno & " And D.DepositNumber between " & mFromDepNo & " And " & mToDepNo & " And ToDate = '" & GetDateStringForSQL(mDate) & "' and at.CalculateTds = 1 " & _
             " and a.customernumber in(Select a.customernumber From TDSProjection t , Accounts A   where t.acno = a.acno and A.Acno Between " & mFromAcno & " and " & mToAcno & " And ToDate = '" & GetDateStringForSQL(mDate) & "' and TDSAmount <> 0) "

            ' Second half: deposits with status 9 and a positive FiscalAmount. They carry no
            ' projection row, so FiscalAmount is reported as Interest and TDSAmount is fixed at 0.
            ' The same customer filter applies.
            Qry = Qry + "union all " & _
                                         "Select At.AccountName, A.Actype, A.BranchCode, A.Acno, D.DepositNumber , D.ReceiptNumber, A.Name, D.DepositDate, " & _
                                         " D.MaturityDate, D.DepositAmount, D.MaturityAmount, D.FiscalAmount as Interest, 0 as TDSAmount , i.descr ,i.Code,i.Limit,i.Rate,A.CustomerNumber as CustNo,D.Status,d.closingdate,d.interestRate  From " & _
                                         "depositmaster d, Accounts A , Accounttype at , Incometax i ,customer C where at.code = a.actype and a.acno = d.acno And  c.Code = a.CustomerNumber and c.itcode = i.code And D.Acno Between " & mFromAcno & " and " & mToAcno & " And D.DepositNumber between " & mFromDepNo & " And " & mToDepNo & " and d.status = 9 and d.fiscalamount > 0 and at.CalculateTds = 1 " & _
                                         " and a.customernumber in(Select a.customernumber From TDSProjection t , Accounts A   where t.acno = a.acno and A.Acno Between " & mFromAcno & " and " & mToAcno & " And ToDate = '" & GetDateStringForSQL(mDate) & "' and TDSAmount <> 0) "

            ' Appended after the second SELECT, so the ordering applies to the combined result.
            Qry = Qry + " Order By A.Acno, D.DepositNumber"
            rec = OpenDataTable(Qry)
            Return rec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReport", gModuleName)
        End Try
    End Function
End Class

Public Class dInterestProjection
    Inherits DataCommon


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInterestProjection"
    ''' <summary>
    ''' Used by dbHelper.GetFieldNames to build the column list and as the name of the table
    ''' OpenDataTable returns.
    ''' </summary>
    Protected Const TableName As String = "InterestProjection"

    Public Sub New()
        MyBase.New()
    End Sub


    Public Function GetRecord(ByVal AcNo As Long, ByVal SerialNumber As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim rec As DataTable
            Dim Qry As String
            ' A blank or whitespace-only sQuery means the key query is built here; any other text
            ' is run exactly as the caller passed it.
            If sQuery.Trim = "" Then
                Qry = "Select  " & dbHelper.GetFieldNames(TableName) & " from InterestProjection where Acno = " & AcNo & " and depositnumber = " & SerialNumber
            Else
                Qry = sQuery
            End If
            rec = OpenDataTable(Qry, dt, TableName)
            Return rec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function DeleteAllRecord() As Boolean
        Try
            ' Empties the whole table with no account range, unlike the range delete in
            ' dTDSProjection.
            Dim Qry As String = "Truncate Table InterestProjection"
            ExecuteQuery(Qry)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteAllRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the interest projection report for one ToDate. The query text depends on the bank
    ''' nature value and the BankShortName setting.
    ''' </summary>
    Public Function GetReport(ByVal mFromAcno As Double, _
                              ByVal mToAcno As Double, _
                              ByVal mFromDepNo As Short, _
                              ByVal mToDepNo As Short, _
                              ByVal mDate As Date) As DataTable
        Dim rec As DataTable
        Dim idep As New dBankParameters
        Dim BankNature As Short
        Try
            ' Read from dBankParameters before any query is built.
            BankNature = idep.GetBankNature
            Dim Qry As String
            ' Bank nature 10 formats the date with GetDateStringForSQL and returns no MonthDays
            ' column; both other branches format it with SQLDATEFORMAT and add that column.
            If BankNature = 10 Then
                ' The left outer join keeps deposits with no payment instruction, leaving
                ' PayToAcno null. Instruction rows with status 9 or a nonzero intmat are excluded.
                ' More than one matching instruction would repeat the deposit.
                Qry = "Select At.AccountName, A.Actype, A.BranchCode, A.Acno, D.DepositNumber , D.ReceiptNumber, A.Name, D.DepositDate, " & _
                                         " D.MaturityDate, D.DepositAmount, D.MaturityAmount, t.Interest, " & GetIsNullForSQL & "(t.DueInterest,0) as DueInterest, " & _
                                         GetIsNullForSQL & "(T.TDSAmount,0) as TDSAmount, t.FromDate, t.ToDate, D.InterestRate, d.interestfrequency, d.interestindicator, ip.PayToAcno  ,A.CustomerNumber as CustNo From " & _
                                         "depositmaster d left outer join interestpaymentdetail ip on ip.acno = d.acno and ip.depositnumber = d.depositnumber  and " & GetIsNullForSQL & "(ip.status,0) <> 9 and (ip.intmat is null or ip.intmat=0), " & _
                                         "InterestProjection t , Accounts A , Accounttype at where at.code = a.actype and a.acno = d.acno And  t.acno = d.acno " & _
                                         "And t.depositnumber = d.depositnumber And D.Acno Between " & mFromAcno & " and " & mToAcno & " And D.DepositNumber between " & mFromDepNo & " And " & mToDepNo & " And ToDate = '" & GetDateStringForSQL(mDate) & "' Order By A.Acno, D.DepositNumber"
            Else
                ' Appending "" turns a missing setting into an empty string before ToUpper, and
                ' the comparison ignores case.
                If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDATO" Then
                    ' For account types with isfloatingfd = 1, the rate comes from the projection
                    ' row rather than the deposit. MonthDays is 'D' when PeriodMonth is null or 0,
                    ' otherwise 'M'.
                    Qry = "Select At.AccountName, A.Actype, A.BranchCode, A.Acno, D.DepositNumber , D.ReceiptNumber, A.Name, D.DepositDate, " & _
                                                                    " D.MaturityDate, D.DepositAmount, D.MaturityAmount, t.Interest," & GetIsNullForSQL & "(t.DueInterest,0) as DueInterest, " & _
                                                                     GetIsNullForSQL & "(T.TDSAmount,0) as TDSAmount, t.FromDate, t.ToDate, case " & GetIsNullForSQL & "(at.isfloatingfd,0) when 1 then t.InterestRate else  D.InterestRate end  as InterestRate, d.interestfrequency, d.interestindicator, ip.PayToAcno  ,A.CustomerNumber as CustNo, Case " & GetIsNullForSQL & "(d.PeriodMonth,0) When 0 Then 'D' Else 'M' End MonthDays From " & _
                                                                    "depositmaster d left outer join interestpaymentdetail ip on ip.acno = d.acno and ip.depositnumber = d.depositnumber  and " & GetIsNullForSQL & "(ip.status,0) <> 9 and (ip.intmat is null or ip.intmat=0), " & _
                                                                    "InterestProjection t , Accounts A , Accounttype at where at.code = a.actype and a.acno = d.acno And  t.acno = d.acno " & _
                                                                    "And t.depositnumber = d.depositnumber And D.Acno Between " & mFromAcno & " and " & mToAcno & " And D.DepositNumber between " & mFromDepNo & " And " & mToDepNo & " And ToDate = '" & mDate.ToString(SQLDATEFORMAT) & "' Order By A.Acno, D.DepositNumber"
                Else
                    ' Same as the previous branch except that InterestRate always comes from
                    ' depositmaster.
                    Qry = "Select At.AccountName, A.Actype, A.BranchCode, A.Acno, D.DepositNumber , D.ReceiptNumber, A.Name, D.DepositDate, " & _
                                                                        " D.MaturityDate, D.DepositAmount, D.MaturityAmount, t.Interest," & GetIsNullForSQL & "(t.DueInterest,0) as DueInterest, " & _
                                                                         GetIsNullForSQL & "(T.TDSAmount,0) as TDSAmount, t.FromDate, t.ToDate,  D.InterestRate as InterestRate, d.interestfrequency, d.interestindicator, ip.PayToAcno  ,A.CustomerNumber as CustNo, Case " & GetIsNullForSQL & "(d.PeriodMonth,0) When 0 Then 'D' Else 'M' End MonthDays From " & _
                                                                        "depositmaster d left outer join interestpaymentdetail ip on ip.acno = d.acno and ip.depositnumber = d.depositnumber and " & GetIsNullForSQL & "(ip.status,0) <> 9 and (ip.intmat is null or ip.intmat=0), " & _
                                                                        "InterestProjection t , Accounts A , Accounttype at where at.code = a.actype and a.acno = d.acno And  t.acno = d.acno " & _
                                                                        "And t.depositnumber = d.depositnumber And D.Acno Between " & mFromAcno & " and " & mToAcno & " And D.DepositNumber between " & mFromDepNo & " And " & mToDepNo & " And ToDate = '" & mDate.ToString(SQLDATEFORMAT) & "' Order By A.Acno, D.DepositNumber"
                End If

            End If
            rec = OpenDataTable(Qry)
            Return rec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReport", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Creates TDS receivables for a customer's closed deposits, then returns that customer's
    ''' unpaid TDS rows. Passing mForGetrRecOnly = True skips the writes and only reads.
    ''' </summary>
    Public Function GetAllClosedDepositForTDS(ByVal mCustomerId As Integer, ByVal mRate As Decimal, Optional ByVal mForGetrRecOnly As Boolean = False, Optional ByVal pBranchcode As Integer = 0) As DataTable
        Try
            Dim rec As DataTable
            Dim Qry As String


            If Not mForGetrRecOnly Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Adds one row for each status 9 deposit with nonzero FiscalAmount and
                    ' Yearlytax 0 whose deposit number the customer has not already used in
                    ' TDSReceivable. TDS is FiscalAmount * mRate / 100 rounded to whole units, so
                    ' 12345 at 10 gives 1234.5, stored as 1235.
                    Qry = "insert into TDSReceivable  select Customernumber,d.Acno,DepositNumber,'' as TDSPaidDate,FiscalAmount as IntAmt,round(FiscalAmount * " & mRate & "/100,0) as TDSAmount,0 as TDSPaid,0,0 " & _
                         " from accounts a,depositmaster d where a.acno =d.acno and a.customernumber = " & mCustomerId & " and d.status = 9 and fiscalamount <> 0 and yearlytax = 0 " & _
                         " and d.depositnumber not in (select depositno  from TDSReceivable where customerno = " & mCustomerId & " ) "
                    ' A nonzero branch code restricts the inserted rows to that branch; 0 means
                    ' all branches.
                    If pBranchcode <> 0 Then
                        Qry = Qry & " and d.branchcode = " & pBranchcode
                    End If
                Else
                    ' Oracle form of the same insert, with one more value column filled from
                    ' SEQ_TDSReceivable.NextVal.
                    Qry = "insert into TDSReceivable  select Customernumber,d.Acno,DepositNumber,'' as TDSPaidDate,FiscalAmount as IntAmt,round(FiscalAmount * " & mRate & "/100,0) as TDSAmount,0 as TDSPaid,0,0,SEQ_TDSReceivable.NextVal " & _
                         " from accounts a,depositmaster d where a.acno =d.acno and a.customernumber = " & mCustomerId & " and d.status = 9 and fiscalamount <> 0 and yearlytax = 0 " & _
                         " and d.depositnumber not in (select depositno  from TDSReceivable where customerno =  " & mCustomerId & " ) "
                    If pBranchcode <> 0 Then
                        Qry = Qry & " and d.branchcode = " & pBranchcode
                    End If
                End If
                ExecuteQuery(Qry)
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle sets Yearlytax to the sum of TDSAmt over the deposit's TDSReceivable
                    ' rows. A nonzero Yearlytax then keeps the deposit out of later inserts.
                    Qry = "  Update Depositmaster d set  Yearlytax = " & _
                                      " (Select  sum(TDSAmt) from TDSReceivable t  where(d.acno = t.acno And d.DepositNumber = t.DepositNo)) " & _
                                      " where d.status = 9 and" & _
                                      " nvl(fiscalamount,0) <> 0 and nvl(yearlytax,0) = 0  "
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' The SQL Server form takes TDSAmt from the joined receivable row. Like the
                    ' Oracle form, it is not limited to mCustomerId.
                    Qry = "Update Depositmaster set Yearlytax = t.TDSAmt " & _
                                                            "from depositmaster d,TDSReceivable t where d.acno=t.acno and d.DepositNumber = t.DepositNo " & _
                                                            " and d.status = 9 and fiscalamount <> 0 and yearlytax = 0 "
                End If
                ExecuteQuery(Qry)
            End If

            ' Keeps rows whose TDS amount minus TDS paid is not zero, with nulls counted as 0. A
            ' row with tdsamt 1235 and tdspaid 1235 is therefore left out.
            Qry = "select * from TDSReceivable where CustomerNo = " & mCustomerId & " and " & GetIsNullForSQL() & "(tdsamt,0)-" & GetIsNullForSQL() & "(tdspaid,0) <> 0 "
            rec = OpenDataTable(Qry, "TDSReceivable")

            Return rec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllClosedDepositForTDS", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one InterestProjection row. decIntRate defaults to 0, and this InterestRate column is
    ''' the rate GetReport shows for floating-FD account types.
    ''' </summary>
    Public Function InsertRecord(ByVal dblAcno As Double, _
                                        ByVal intDepositNumber As Integer, _
                                        ByVal intBranchCode As Integer, _
                                        ByVal dtFromdate As Date, _
                                        ByVal dtToDate As Date, _
                                        ByVal decIntAmt As Decimal, _
                                        ByVal decTDSAmt As Decimal, _
                                        ByVal decDueInt As Decimal, _
                                        Optional ByVal decIntRate As Decimal = 0) As Boolean
        Try

            Dim strQry As String
            strQry = "insert into InterestProjection(Acno,DepositNumber,BranchCode,FromDate,ToDate,Interest,TDSAmount,DueInterest,InterestRate) "
            ' Dates are formatted with SQLDATEFORMAT and the numbers are concatenated as literals.
            strQry = strQry & " values (" & dblAcno & "," & intDepositNumber & "," & intBranchCode & ",'" & dtFromdate.ToString(SQLDATEFORMAT) & "','" & dtToDate.ToString(SQLDATEFORMAT) & "'," & decIntAmt & "," & decTDSAmt & "," & decDueInt & "," & decIntRate & ")"

            ExecuteQuery(strQry)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertRecord", gModuleName)
        End Try
    End Function
End Class

Public Class dTDSRatePattern
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDSRatePattern"
    ''' <summary>
    ''' Used by dbHelper.GetFieldNames to build the column list and as the name of the table
    ''' OpenDataTable returns.
    ''' </summary>
    Protected Const TableName As String = "TDSRatePattern"


    ''' <summary>
    ''' Reads TDS rate pattern rows by pattern number and starting date, or runs sQuery when one is
    ''' given.
    ''' </summary>
    Public Function GetRecord(ByVal intTDSNo As Short, ByRef sDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim rec As DataTable
            Dim strQry As String
            ' Pattern number 0 together with a DBNull date asks for no record. The condition 1=2
            ' then returns an empty table that still has the pattern columns, ready for new rows
            ' to be saved through InsertUpdateRecord.
            If intTDSNo = 0 And IsDBNull(sDate) Then
                If IsNothing(sQuery) Then
                    strQry = "select " & dbHelper.GetFieldNames(TableName) & " from TDSRatePattern where 1=2"
                Else
                    strQry = sQuery
                End If
            Else
                ' Reached whenever either key is set, so a zero pattern number with a real date
                ' still searches by that date.
                If IsNothing(sQuery) Then
                    strQry = "Select " & dbHelper.GetFieldNames(TableName) & " from TDSRatePattern where TDSno = " & intTDSNo & " and StartingDate = '" & (GetDateStringForSQL(sDate)) & "' "
                Else
                    strQry = sQuery
                End If
            End If
            rec = OpenDataTable(strQry, TableName)
            Return rec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Saves the table's changes; a failure is reported as False rather than thrown, so
            ' callers must check the result.
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns the slabs of one pattern whose endingdate falls strictly after vEffectiveFrom.
    ''' Nothing is returned on failure.
    ''' </summary>
    Public Function GetRecordByDateCondition(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Object) As DataTable
        Try
            Dim rec As DataTable
            Dim strQry As String
            strQry = "select " & dbHelper.GetFieldNames(TableName) & " from TDSRatePattern where TDSno=" & intPatternCd & " and endingdate>'" & (GetDateStringForSQL(vEffectiveFrom)) & "'"
            rec = OpenDataTable(strQry, TableName)
            Return rec
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim rec As DataTable
            Dim strQry As String
            ' Lists the unauthorised TDS patterns, taking the description from patternmaster
            ' (restricted to the TDS pattern type) and the operator's alphacode from users.
            strQry = "select p.description,TDSrate,createdate,startingdate,endingdate,minrate,maxrate,u.alphacode,remarks,pl.TDSno,pl.operator from TDSRatePattern pl, patternmaster p,users u where u.code=pl.operator and p.code=pl.TDSno " & " and p.type=" & EnumClass.PatternTypeEnum.TDS & " and pl.authorised=0"
            rec = OpenDataTable(strQry, TableName)
            Return rec
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetListForAuthorisation() As DataTable
        Try
            Dim rec As DataTable
            Dim strQry As String
            ' Lists the unauthorised patterns for authorisation without the patternmaster join, so
            ' no description is returned. Nothing is returned on failure.
            strQry = "select p.TDSno,p.TDSrate,p.startingdate,p.endingdate,u.alphacode " & " from TDSRatePattern p,users u where u.code=p.operator and p.authorised=0"
            rec = OpenDataTable(strQry, TableName)
            Return rec
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
