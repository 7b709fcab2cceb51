' Builds and runs reporting queries over account, customer, balance, deposit and
' standing-instruction tables. The reports are remittance transactions for one day, balance
' confirmations for a range of accounts or customers, deposit renewal advice and
' standing-instruction listings. Each public function assembles a SQL string by concatenation and
' formats dates through GetDateStringForSQL. It gets the null-replacement function from
' GetIsNullForSQL, passes the text to OpenDataTable with the inherited TableName, and returns the
' resulting DataTable. The functions keep no state between calls, apart from inherited members
' such as DBType, TableName and gModuleName, so they can be called in any order. Any exception is
' wrapped by LANVOVEXError with the function name and rethrown.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dPRTProcess
	Inherits clsCommon
	
    ''' <summary>
    ''' Returns the transactions dated exactly StDate whose status is null or 0. They come from
    ''' dailytransactions joined to trnremitdetails, glpl and utilityMaster on the same account
    ''' number. Rows are limited to accounts with accountNature 10, a service type chosen by Ind,
    ''' and a positive instrumentfrom, and are ordered by account number.
    ''' </summary>
    Public Function BSNLPRTRs(ByVal StDate As Object, ByVal Ind As Short) As DataTable

        Dim Indicator As Integer
        Dim mClause As String

        Try

            mClause = ""

            ' Ind is swapped before it reaches the filter: Ind 1 selects serviceType 2 and Ind 2
            ' selects serviceType 1. Any other Ind leaves Indicator at its Integer default of 0,
            ' so the query then asks for serviceType=0.
            If Ind = 1 Then
                Indicator = 2
            ElseIf Ind = 2 Then
                Indicator = 1
            End If

            ' The four tables are joined on acno alone. A transaction therefore appears once for
            ' each matching combination of rows in trnremitdetails, glpl and utilityMaster for
            ' that account.
            mClause = "select a.trndate,a.acno,a.amount,a.crdr,a.type,a.particulars," & _
            "a.chequenumber,a.chequedate,a.vouchernumber, " & _
            " a.scrollid,a.entrytime,a.authorised,b.Favouring ," & _
            " b.BCRemarks, b.RemmiterName,d.servicetype ," & _
            " d.Descr, b.InstrumentFrom  " & _
            "from dailytransactions a,trnremitdetails b,glpl c,utilityMaster d " & _
            "Where a.Acno = b.Acno And a.Acno = c.Acno  And a.Acno = d.Acno and " & GetIsNullForSQL() & "(a.status,0)=0" & _
            " and c.accountNature=10 and d.serviceType=" & Indicator & " and b.instrumentfrom>0 " & _
            "and a.trndate='" & GetDateStringForSQL(StDate, False) & "' order by a.acno"

            BSNLPRTRs = OpenDataTable(mClause, TableName, True)

        Catch ex As Exception
            ' The original exception is wrapped with the function name and module name, so callers
            ' receive a single exception type from every function here.
            Throw LANVOVEXError(ex, "BSNLPRTRs", gModuleName, True)

        End Try


    End Function

    ''' <summary>
    ''' Lists customer addresses and balances for a range of values. With CustInd "A" the range
    ''' StAcno..EndAcno applies to account numbers; any other CustInd applies it to customer codes.
    ''' Rows are limited to branch BrCode unless it equals HOBRANCHCODE. Equal BalDate and
    ''' WorkingDate report the live am.clearbalance. Different dates take the first balances row
    ''' after a cutoff date, falling back to am.clearbalance when there is none. For SBI banks or
    ''' baseType 6, per-account deposit sums are appended with UNION ALL, so an account present in
    ''' both sources appears twice.
    ''' </summary>
    Public Function GetBalanceConfermation(ByVal BrCode As Short, ByVal CustInd As String, _
                                           ByVal StAcno As Double, ByVal EndAcno As Double, _
                                           ByVal CloseAc As Boolean, ByVal BalDate As Date, _
                                           ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False, _
             Optional ByVal mShowZeroBalanceRecords As Boolean = False, Optional ByVal baseType As Short = 0) As DataTable

        Dim SQL As String
        Dim bankNature As BankNatureEnum
        Dim dBankParams As dBankParameters

        Try


            ' Bank nature is read on every call through a new dBankParameters instance. It decides
            ' only whether the deposit block is appended.
            dBankParams = New dBankParameters
            bankNature = dBankParams.GetBankNature

            ' The historical path runs whenever the dates differ, whether BalDate is earlier or
            ' later than WorkingDate.
            If BalDate <> WorkingDate Then
                ' Any other DBType uses the NVL and ROWNUM form in the Else branch.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ' If no later balances row exists, ISNULL falls back to am.clearbalance.
                    SQL = "select a.customernumber,a.name,'" & WorkingDate & "' as Baldate, " & _
                    "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office,c.resphone1,c.cellphone, " & _
                    "c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity , c.offpin, t.alphacode,a.acno,a.branchcode, a.CurrencyCode, " & _
                    "isnull((select top 1 openingbalance from balances where acno=am.acno and trndate >'" & GetDateStringForSQL(WorkingDate, False) & "' order by trndate),am.clearbalance) as clearbalance "

                    ' When the flag is off, a literal column stands in for OBalDate. This keeps
                    ' the column count equal on both sides of any UNION ALL added below.
                    If mShowSecondDate Then
                        SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = '" & GetDateStringForSQL(WorkingDate, False) & "' ) as OBalDate "
                    Else
                        SQL = SQL & " , '' as OBalDate "
                    End If

                    ' The zero-balance filter repeats the TOP 1 subquery from the select list
                    ' because SQL cannot refer to a select alias in WHERE. Example: with CustInd
                    ' "A", StAcno 1000 and EndAcno 1999, the query ends with am.acno between 1000
                    ' and 1999.
                    SQL = SQL & " from accountmaster am, accounts a, customer c,accounttype t " & _
                    "Where am.acno = a.acno  and t.currencycode = a.currencycode  And a.customernumber = c.code " & _
                    IIf(CloseAc, "and " & GetIsNullForSQL() & "(a.status,0) <> 9  ", "") & _
                    IIf(Not mShowZeroBalanceRecords, " and " & GetIsNullForSQL() & "((select top 1 openingbalance from balances where acno=am.acno and trndate > '" & GetDateStringForSQL(WorkingDate, False) & "' order by trndate),am.clearbalance) > 0 ", "") & _
                    "and a.actype = t.code and " & IIf(CustInd = "A", " am.acno ", " c.code ") & "between " & StAcno & " and " & EndAcno
                    ' The numeric branch code is appended unquoted. HOBRANCHCODE skips the branch
                    ' filter, so all branches are included.
                    If BrCode <> HOBRANCHCODE Then SQL = SQL & " and a.branchcode = " & BrCode
                    ' The appended select keeps the same column order as the first one. Here
                    ' clearbalance comes from the deposit sum in the derived table am.
                    If bankNature = BankNatureEnum.SBI Or baseType = 6 Then
                        SQL = SQL & " union all select a.customernumber,a.name,'" & WorkingDate & "' as Baldate, " & _
                        "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office,c.resphone1,c.cellphone, " & _
                        "c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity , c.offpin, t.alphacode,a.acno,a.branchcode, a.CurrencyCode ,am.clearbalance "

                        If mShowSecondDate Then
                            SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = '" & GetDateStringForSQL(BalDate, False) & "' ) as OBalDate "
                        Else
                            SQL = SQL & " , '' as OBalDate "
                        End If

                        ' A deposit counts toward the sum if it is dated on or before WorkingDate
                        ' and either its status is not 9, or its status is 9 with a ClosingDate
                        ' after WorkingDate. Example: a 5000 deposit made before WorkingDate and
                        ' closed a day after it still adds 5000 to that account's ClearBalance.
                        SQL = SQL & " from (select Acno,sum(DepositAmount) as ClearBalance from Depositmaster " & _
       "where  depositdate <= '" & GetDateStringForSQL(WorkingDate, False) & "' " & _
        " and (" & GetIsNullForSQL() & "(status,0) <> 9 or (" & GetIsNullForSQL() & "(status,0) = 9 and ClosingDate > '" & GetDateStringForSQL(WorkingDate, False) & "'))  " & _
        "Group by AcNo)  am, accounts a, customer c,accounttype t " & _
                        "Where am.acno = a.acno  and UPPER(t.currencycode) = UPPER(a.currencycode) And a.customernumber = c.code " & _
                        IIf(CloseAc, " and " & GetIsNullForSQL() & "(a.status,0) <> 9  ", "") & IIf(Not mShowZeroBalanceRecords, " and am.clearbalance > 0 ", "") & "and a.actype = t.code and " & IIf(CustInd = "A", " am.acno ", " c.code ") & "between " & StAcno & " and " & EndAcno
                        If BrCode <> HOBRANCHCODE Then SQL = SQL & " and a.branchcode = " & BrCode
                    End If
                Else
                    ' Here the inner ordered select wrapped in rownum < 2 takes the first balances
                    ' row after the cutoff, which matches TOP 1. In this branch the cutoff is
                    ' BalDate, while the SQL Server branch above uses WorkingDate.
                    SQL = "select a.customernumber,a.name,'" & WorkingDate & "' as Baldate, " & _
                    "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office,c.resphone1,c.cellphone, " & _
                    "c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity , c.offpin, t.alphacode,a.acno,a.branchcode, a.CurrencyCode," & _
                    "  nvl((select * from (select  openingbalance from balances where acno=am.acno and trndate >'" & GetDateStringForSQL(BalDate, False) & "' order by trndate) where rownum < 2),am.clearbalance) as clearbalance"

                    ' The second-date lookup in the first select uses WorkingDate, while the
                    ' appended deposit select uses BalDate.
                    If mShowSecondDate Then
                        SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = '" & GetDateStringForSQL(WorkingDate, False) & "' ) as OBalDate "
                    Else
                        SQL = SQL & " , '' as OBalDate "
                    End If

                    ' In this branch the CloseAc filter writes NVL directly. The zero-balance
                    ' filter repeats the ROWNUM subquery from the select list.
                    SQL = SQL & " from accountmaster am, accounts a, customer c,accounttype t" & _
                    " Where am.AcNo = a.AcNo  and UPPER(t.currencycode) = UPPER(a.currencycode) And a.CustomerNumber = c.Code " & _
                    IIf(CloseAc, "and NVL(a.status,0) <> 9  ", "") & IIf(Not mShowZeroBalanceRecords, " and nvl((select * from (select  openingbalance from balances where acno=am.acno and trndate >'" & GetDateStringForSQL(BalDate, False) & "' order by trndate) where rownum < 2),am.clearbalance) > 0 ", "") & " and a.actype = t.code and  " & IIf(CustInd = "A", " am.acno ", " c.code ") & "between " & StAcno & " and " & EndAcno
                    If BrCode <> HOBRANCHCODE Then SQL = SQL & " and a.branchcode = " & BrCode

                    ' The deposit block matches the SQL Server one, including the WorkingDate
                    ' cutoff and the ClosingDate test for status 9 rows.
                    If bankNature = BankNatureEnum.SBI Or baseType = 6 Then
                        SQL = SQL & " union all select a.customernumber,a.name,'" & WorkingDate & "' as Baldate, " & _
                        "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office,c.resphone1,c.cellphone, " & _
                        "c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity , c.offpin, t.alphacode,a.acno,a.branchcode, a.CurrencyCode ,am.clearbalance "

                        If mShowSecondDate Then
                            SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = '" & GetDateStringForSQL(BalDate, False) & "' ) as OBalDate "
                        Else
                            SQL = SQL & " , '' as OBalDate "
                        End If

                        SQL = SQL & " from (select Acno,sum(DepositAmount) as ClearBalance from Depositmaster " & _
       "where  depositdate <= '" & GetDateStringForSQL(WorkingDate, False) & "' " & _
        " and (" & GetIsNullForSQL() & "(status,0) <> 9 or (" & GetIsNullForSQL() & "(status,0) = 9 and ClosingDate > '" & GetDateStringForSQL(WorkingDate, False) & "'))  " & _
        "Group by AcNo)  am, accounts a, customer c,accounttype t " & _
                        "Where am.acno = a.acno  and UPPER(t.currencycode) = UPPER(a.currencycode) And a.customernumber = c.code " & _
                        IIf(CloseAc, " and " & GetIsNullForSQL() & "(a.status,0) <> 9  ", "") & IIf(Not mShowZeroBalanceRecords, " and am.clearbalance > 0 ", "") & "and a.actype = t.code and " & IIf(CustInd = "A", " am.acno ", " c.code ") & "between " & StAcno & " and " & EndAcno
                        ' The branch filter is applied to the second select as well, so both
                        ' halves of the union cover the same branch.
                        If BrCode <> HOBRANCHCODE Then SQL = SQL & " and a.branchcode = " & BrCode
                    End If
                End If
            Else
                ' On the current-date path the Baldate text is BalDate converted by the default
                ' Date to String conversion rather than GetDateStringForSQL, so its format follows
                ' the current culture. Here clearbalance comes before CurrencyCode, the reverse of
                ' the historical branches, so callers reading columns by position see a different
                ' layout.
                SQL = "select a.customernumber,a.name,'" & BalDate & "' as Baldate, " & _
                "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office,c.resphone1,c.cellphone, " & _
                "c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity , c.offpin, t.alphacode,a.acno,a.branchcode, am.clearbalance,a.CurrencyCode "

                ' RegionDateMst is matched on exact EnglishDate; a date with no entry yields NULL
                ' in OBalDate.
                If mShowSecondDate Then
                    SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = '" & GetDateStringForSQL(BalDate, False) & "' ) as OBalDate "
                Else
                    SQL = SQL & " , '' as OBalDate "
                End If

                SQL = SQL & " from accountmaster am, accounts a, customer c,accounttype t " & _
                "Where am.acno = a.acno and UPPER(t.currencycode) = UPPER(a.currencycode) And a.customernumber = c.code " & _
                IIf(CloseAc, " and " & GetIsNullForSQL() & "(a.status,0) <> 9  ", "") & IIf(Not mShowZeroBalanceRecords, " and am.clearbalance > 0 ", "") & "and a.actype = t.code and " & IIf(CustInd = "A", " am.acno ", " c.code ") & "between " & StAcno & " and " & EndAcno
                If BrCode <> HOBRANCHCODE Then SQL = SQL & " and a.branchcode = " & BrCode

                ' The union half repeats the first select's column order, clearbalance then
                ' CurrencyCode, as UNION ALL requires.
                If bankNature = BankNatureEnum.SBI Or baseType = 6 Then
                    SQL = SQL & " union all select a.customernumber,a.name,'" & BalDate & "' as Baldate, " & _
                    "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office,c.resphone1,c.cellphone, " & _
                    "c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity , c.offpin, t.alphacode,a.acno,a.branchcode, am.clearbalance,a.CurrencyCode "

                    If mShowSecondDate Then
                        SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = '" & GetDateStringForSQL(BalDate, False) & "' ) as OBalDate "
                    Else
                        SQL = SQL & " , '' as OBalDate "
                    End If

                    ' Deposits are summed without a date cutoff here. Rows with a NULL status
                    ' count as open and are included in the sum.
                    SQL = SQL & " from (select Acno,sum(DepositAmount) as ClearBalance from Depositmaster where " & GetIsNullForSQL() & "(status,0) <> 9 Group by AcNo)  am, accounts a, customer c,accounttype t " & _
                    "Where am.acno = a.acno  and UPPER(t.currencycode) = UPPER(a.currencycode) And a.customernumber = c.code " & _
                    IIf(CloseAc, " and " & GetIsNullForSQL() & "(a.status,0) <> 9  ", "") & IIf(Not mShowZeroBalanceRecords, " and am.clearbalance > 0 ", "") & "and a.actype = t.code and " & IIf(CustInd = "A", " am.acno ", " c.code ") & "between " & StAcno & " and " & EndAcno
                    ' Without this repeat, deposit rows from other branches would be added to a
                    ' single-branch report.
                    If BrCode <> HOBRANCHCODE Then SQL = SQL & " and a.branchcode = " & BrCode
                End If
            End If

            ' The query text is fully built at this point; OpenDataTable runs it and its table
            ' becomes the result.
            GetBalanceConfermation = OpenDataTable(SQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceConfermation", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns every Depositmaster row whose acno lies between StAcno and EndAcno inclusive. Each
    ''' row carries customer address, account type and deposit terms. Accounts and account types are
    ''' matched on type code and case-insensitive currency code.
    ''' </summary>
    Public Function GetFdRenAdvice(ByRef StAcno As Double, ByRef EndAcno As Double, _
                         ByRef StCust As Integer, ByRef EndCust As Integer, _
                         ByRef StDate As Object, ByRef EndDate As Object, ByRef WorkingDate As Object) As DataTable

        Dim SQL As String = ""

        Try

            ' The Double bounds are concatenated into the text. Whole account numbers such as
            ' 100200 and 100299 appear without decimals, giving d.acno between 100200 and 100299.
            SQL = "select d.acno,depositnumber ,receiptnumber,c.name,depositdate,totalrenewal, " & _
                        "c.resaddress1, c.resaddress2, c.resaddress3, C.rescity, c.resPin,c.office," & _
                        "a.CurrencyCode, c.OfficeAddress1 , c.OfficeAddress2, c.OfficeAddress3, c.OffCity, " & _
                        "c.OffPin, Scheme ,d.BranchCode,DepositAmount, DepositDate, PeriodMonth,PeriodDays," & _
                        "interestrate,renewaldate, MaturityDate , MaturityAmount, overduedate, DateOfDeposit, NoOfRenewal," & _
                        " t.AlphaCode, t.AccountName from depositmaster d,accounts a, customer c ,accounttype t " & _
                        "Where d.Acno = a.Acno  and UPPER(t.currencycode) = UPPER(a.currencycode) And a.CustomerNumber = c.Code And a.AcType = t.Code  and d.acno between " & StAcno & " and " & EndAcno

            GetFdRenAdvice = OpenDataTable(SQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFdRenAdvice", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Lists standing instructions with details for both sides. The aliases a1, c1 and t1 describe
    ''' the credit account and its customer, while a2, c2 and t2 describe the debit account. si.*
    ''' follows the named columns, so all instruction columns are returned as well.
    ''' </summary>
    Public Function GetSiExecut(ByVal CustInd As String, ByVal Ind As Short, ByVal StAcno As Double, ByVal EndAcno As Double, _
                            ByVal StDate As Date, ByVal EndDate As Date, ByVal CloseAc As Boolean, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        Dim SQL As String

        Try

            SQL = "select a1.branchcode as cbrcode,c1.resaddress1 as cradd1, c1.resaddress2 as cradd2,si.debitacno,si.creditacno,si.sidate, " & _
               "c1.resaddress3 as cradd3, C1.rescity as crcity, c1.resPin as crpin, c1.office as coffice,c1.OfficeAddress1 as coadd1," & _
               " c1.OfficeAddress2 as coadd2, c1.OfficeAddress3 as coadd3, c1.OffCity as cocity, " & _
               "c1.OffPin as copin, t1.AlphaCode as calpha , t1.AccountName as caname, a2.branchcode as dbrcode,c2.resaddress1 as dradd1," & _
               " c2.resaddress2 as dradd2, " & _
               "c2.resaddress3 as dradd3, C2.rescity as drcity, c2.resPin as drpin, c2.office as doffice,c2.OfficeAddress1 as doadd1," & _
               " c2.OfficeAddress2 as doadd2, c2.OfficeAddress3 as doadd3, c2.OffCity as docity, " & _
               "c2.OffPin as dopin, t2.AlphaCode as dalpha , t2.AccountName as daname, a1.CurrencyCode, a1.name as crname,a2.name as drname,si.code as sino,si.amount as SIAmount,si.* "

            ' With mShowSecondDate, each of the four instruction dates is matched to RegionDateMst
            ' by exact EnglishDate. Otherwise four literal columns keep the same column names for
            ' callers.
            If mShowSecondDate Then
                SQL = SQL & " , (Select RegionDate From RegionDateMst where EnglishDate = si.sidate) as osidate  " & _
                    ", (Select RegionDate From RegionDateMst where EnglishDate = si.ExpiryDate) as oExpiryDate  " & _
                    ", (Select RegionDate From RegionDateMst where EnglishDate = si.NextMaturityDate) as oNextMaturityDate  " & _
                    ", (Select RegionDate From RegionDateMst where EnglishDate = si.LastExecutedOn) as oLastExecutedOn "
            Else
                SQL = SQL & " , '' as osidate, '' as oExpiryDate, '' as oNextMaturityDate, '' as oLastExecutedOn "
            End If

            SQL = SQL & " from StandingInstruction si, accounts a1,accounts a2,customer c1, customer c2 ,accounttype t1,accounttype t2 " & _
               "Where si.CreditAcno = a1.Acno And si.DebitAcno = a2.Acno and a1.customernumber = c1.code and a2.customernumber = c2.code and a1.actype=t1.code  and UPPER(t1.currencycode) = UPPER(a1.currencycode) and UPPER(t2.currencycode) = UPPER(a2.currencycode) and a2.actype = t2.code "

            ' An EndAcno of 0 or less skips the range filter entirely. CustInd "A", in any case,
            ' filters on the credit account number; any other value applies the bounds to the
            ' instruction code. Example: CustInd "a", 5 and 9 gives a1.acno between 5 and 9.
            If EndAcno > 0 Then
                If UCase(CustInd) = "A" Then
                    SQL = SQL & " and a1.acno between " & StAcno & " and " & EndAcno
                Else
                    SQL = SQL & " and si.code between " & StAcno & " and " & EndAcno
                End If
            End If

            ' Ind 1 and 2 both limit sidate to StDate..EndDate and then split on nextmaturitydate
            ' against WorkingDate: 1 keeps instructions due on or after it, and 2 keeps those due
            ' before it. Ind 3 uses only the sidate range, and Ind 4 filters expirydate by the
            ' same range instead. Any other Ind adds no date filter.
            If Ind = 1 Then
                SQL = SQL & " and si.sidate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
                SQL = SQL & " and si.nextmaturitydate >= '" & GetDateStringForSQL(WorkingDate, False) & "'"
            ElseIf Ind = 2 Then
                SQL = SQL & " and si.sidate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
                SQL = SQL & " and si.nextmaturitydate < '" & GetDateStringForSQL(WorkingDate, False) & "'"
            ElseIf Ind = 3 Then
                SQL = SQL & " and si.sidate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 4 Then
                SQL = SQL & " and si.expirydate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            End If

            GetSiExecut = OpenDataTable(SQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSiExecut", gModuleName, True)
        End Try

    End Function

End Class
