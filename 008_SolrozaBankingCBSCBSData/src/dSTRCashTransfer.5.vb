' Extracts authorised transactions for a range of account numbers and dates into a work table of
' fixed-width Col1 strings. It then returns that table reformatted and, through dtCSV, split into
' CSV columns. pCrdr picks which crdr codes are extracted; value 4 calls the method twice with
' blnInsert True, once for code 1 and once for code 4, and merges the two work tables into ARFTRN.
' Rows are read from Dailytransactions, from one monthly table, or from a view over several
' monthly tables copied into tmptable, and each call drops that view and table as it ends. The
' shared TempTable field names the work table being built, and DBType chooses between Oracle and
' SQL Server forms of every statement.
Imports Solroza.Banking.CBS.Enums

Partial Public Class dSTRCashTransfer
    Inherits clsCommon


    ''' <summary>
    ''' Returns the formatted rows of ARFTRN and, because dtCSV is ByRef, hands back the
    ''' column-split copy to the caller. pCrdr 1 selects crdr 1 with 3 as the secondary code, 2
    ''' selects 4 with 6, 3 selects both, and 4 merges runs of 1 and 2. With blnInsert True the
    ''' method only builds the work table and returns Nothing. A TrnLimitAmount above zero keeps
    ''' only rows whose amount is strictly greater than it.
    ''' </summary>
    Public Function GetCBSTRNNew(ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pFDate As Object, _
                                 ByVal pTDate As Object, ByVal pFAmt As Decimal, ByVal pTAmt As Decimal, _
                                 ByVal pCrdr As Integer, _
                                 ByVal WorkingDate As Date, Optional ByVal TrnLimitAmount As Double = 0, _
                                 Optional ByVal blnInsert As Boolean = False, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Int16 = 0) As DataTable
        Dim mSqlStr As String = String.Empty
        Dim strCrdr As String = String.Empty
        Dim strCrdr1 As String = String.Empty
        Dim strCrdr2 As String
        Dim strCrdr3 As String
        ' When blnInsert is False the target is always ARFTRN. With blnInsert True, pCrdr 1
        ' targets ARFTRN and pCrdr 2 targets ARFTRNTMP, so the two inner calls made for pCrdr 4
        ' fill separate tables and do not overwrite each other. Any other pCrdr with blnInsert
        ' True leaves TempTable as it already was.
        If blnInsert = False Then
            TempTable = "ARFTRN"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then
                DropTableExist(TempTable, True)
            End If
        Else
            If pCrdr = 1 Then
                TempTable = "ARFTRN"
                DeleteDummyTable(TempTable)
                If TempTable <> "" Then
                    DropTableExist(TempTable, True)
                End If
            ElseIf pCrdr = 2 Then
                TempTable = "ARFTRNTMP"
                DeleteDummyTable(TempTable)
                If TempTable <> "" Then
                    DropTableExist(TempTable, True)
                End If
            End If
        End If

        Try
            ' Takes the first four characters of the account number's text as the branch code, so
            ' 1234000000012 gives 1234. It is used only by the Oracle token card query to look up
            ' BsrCode.
            Dim mBranchCode As Integer = Mid(pFAcno, 1, 4)
            If pCrdr = 1 Then
                ' strCrdr2 filters the main rows. strCrdr3 filters the secondary legs matched
                ' through tdbatchnumber on SQL Server, and strCrdr1 is the list used by the Oracle
                ' token card rows.
                strCrdr = " d.crdr in (1) " : strCrdr2 = " in (1) " : strCrdr1 = " (3) " : strCrdr3 = " in  (3) "
            ElseIf pCrdr = 2 Then
                strCrdr = " d.crdr in (4) " : strCrdr2 = " in (4) " : strCrdr1 = " (6) " : strCrdr3 = " in  (6) "
            ElseIf pCrdr = 3 Then
                strCrdr = " d.crdr in (1,4) " : strCrdr2 = " in (1,4) " : strCrdr1 = " (3,6) " : strCrdr3 = " in (3,6) "
            ElseIf pCrdr = 4 Then ' For CSV1 Transaction
                ' Each inner call builds its table and returns early because blnInsert is True.
                ' Its Finally block drops CashTrnView and tmptable, so the second call rebuilds
                ' them from scratch.
                GetCBSTRNNew(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 1, WorkingDate, TrnLimitAmount, True)
                GetCBSTRNNew(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 2, WorkingDate, TrnLimitAmount, True)
                ' ARFTRNTMP already holds the debit-side rows from the second call, so this
                ' appends the credit-side rows from ARFTRN to it. ARFTRN is then emptied so it can
                ' be refilled in sorted order.
                ExecuteQuery("Insert into ARFTRNTMP (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from ARFTRN", True, 180)
                ExecuteQuery("Truncate table ARFTRN", True, 180)
                ' Oracle numbers the merged rows with rownum over a sorted subquery. SQL Server
                ' relies on ARFTRN's identity column, which TRUNCATE resets, so in both cases Auto
                ' runs in AcNo, TrnDate, Auto order.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("Insert into ARFTRN (Auto,AcNo,Col1,TrnDate) select rownum,AcNo,Col1,TrnDate from (select AcNo,Col1,TrnDate from ARFTRNTMP Order by AcNo,TrnDate,Auto)", True, 180)
                Else
                    ExecuteQuery("Insert into ARFTRN (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from ARFTRNTMP Order by AcNo,TrnDate,Auto", True, 180)
                End If

                DeleteDummyTable("ARFTRNTMP")
                ' Jumps past the source selection and the main query, straight to reading ARFTRN.
                GoTo EndMe
            End If
            Dim tblName As String
            Dim strMonYearForDate As String
            Dim dat As Object
            Dim dat1 As Object
            Dim datWDate As Object
            Dim blnUseOtherThanBranch As Integer
            Dim strFMonthYear As String
            Dim strFYear As String
            Dim strFMonth As String
            Dim strTMonthYear As String
            Dim strTYear As String
            Dim strTMonth As String
            Dim strWMonthYear As String
            ' The live daily table is used only when both ends of the range equal the working
            ' date. Any other range reads the month-wise history tables.
            If pFDate = WorkingDate And pTDate = WorkingDate Then
                tblName = "Dailytransactions" : blnUseOtherThanBranch = 1
            Else
                'For Daily Reports for Transaction against y in (1,2) then use the Daily Transaction Table.
                strMonYearForDate = GetMonYearForDate(pFDate)
                ' GetMonYearForDate returns a pipe-separated string; element 0 is compared as the
                ' month-year and element 1 as the year.
                dat = Split(strMonYearForDate, "|")
                strFMonthYear = dat(0)
                strFYear = dat(1)
                strMonYearForDate = GetMonYearForDate(pTDate)
                dat1 = Split(strMonYearForDate, "|")
                strTMonthYear = dat1(0)
                strTYear = dat1(1)
                strMonYearForDate = GetMonYearForDate(WorkingDate)
                datWDate = Split(strMonYearForDate, "|")
                strWMonthYear = dat1(0)
                strTMonth = dat1(1)
                ' A range that stays inside one month and year reads that single monthly table
                ' directly. Any other range needs the union view built below.
                If strFYear = strTYear And strFMonthYear = strTMonthYear Then
                    'Creates table in database if it dosn't exist..
                    tblName = GetTrnMonthTableName(pFDate, True)
                ElseIf strFYear <> strTYear OrElse strFMonthYear <> strTMonthYear Then
                    'Drops Tables and Views existing in database if present...
                    Try
                        ' Failures while dropping are swallowed, so a view or table that does not
                        ' exist yet does not stop the run.
                        DropTableExist("tmptable", True)
                        DropView("CashTrnView", True)
                    Catch ex As Exception
                    End Try
                    Dim strCashTrnView As String = ""
                    Dim mMonth As DateTime
                    ' Starting at the first day of pFDate's month means a mid-month start still
                    ' includes that month. For example, 15 March to 10 May visits 1 March, 1 April
                    ' and 1 May, then stops because 1 June is after 10 May, so three tables are
                    ' unioned.
                    mMonth = DateSerial(CDate(pFDate).Year, CDate(pFDate).Month, 1)
                    Dim acc As New Text.StringBuilder
                    Do While mMonth <= CDate(pTDate)
                        ' The name is built from TRN, the abbreviated month name and the year, and
                        ' each month contributes one select with the same column list.
                        strCashTrnView = "TRN" & MonthName(mMonth.Month, True) & mMonth.Year & " "
                        acc.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,actype from ")
                        acc.Append(strCashTrnView)
                        ' Each month's select already limits rows to status 0, authorised 1 and
                        ' the account range, so the view carries only those rows.
                        acc.Append(" where status = 0 and authorised=1 and acno between " & pFAcno & " and " & pTAcno)
                        acc.Append(" union ")
                        mMonth = DateAdd(DateInterval.Month, 1, mMonth)
                    Loop
                    ' Cutting the last six characters removes the final "union " so the text ends
                    ' after the last month's where clause. Because plain UNION is used, identical
                    ' rows appearing in two months are collapsed into one.
                    strCashTrnView = acc.ToString.Substring(0, acc.ToString.Length - 6)

                    'Creating View For Cash Transactions Between Two Dates..
                    ExecuteQuery("Create View CashTrnView as " & strCashTrnView, True, 180)
                    'Creating Temps table for last three months..
                    'And Creating Index if not created...
                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.Oracle
                            ' Rows of every crdr code reach tmptable.
                            ExecuteQuery("Create table tmptable as select * from CashTrnView where acno between " & pFAcno & " and " & pTAcno, True, 180)
                        Case EnumClass.DataBaseTypeEnum.SQLServer
                            ' Copying the view into a real table lets the later query, which scans
                            ' the source several times, avoid re-running the union each time. The
                            ' indexes added on SQL Server cover the trndate, acno and type/status
                            ' filters.
                            ExecuteQuery("Select * into tmptable  from CashTrnView where acno between " & pFAcno & " and " & pTAcno, True, 180)
                            ExecuteQuery(" create index ix_tmptable_trndate on tmptable (trndate);create index ix_tmptable_Acno on tmptable (Acno);create index ix_tmptable_type on tmptable (Type,status); ", True, 180)
                    End Select
                    ' Both database branches produce a table under this same name, so the query
                    ' builder below needs no further branching on the source.
                    tblName = "tmptable"
                End If
            End If

            ' The inner select keeps only accounts with at least one qualifying row in the range.
            ' The outer conditions then repeat those filters per row and drop account types whose
            ' subtypeind is 5.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Col1 layout, 1-based: 1-3 'TRN', 4-9 '000001', 10-16 BsrCode, 17-36 Acno, 37-56
                ' Auto, 57-64 DDMMYYYY, 65 'C', 66 C or D, 67-86 amount rounded to whole units,
                ' 87-89 currency, 90 'X', then 91-100 particulars. The Oracle CSV offsets below
                ' depend on this layout. Numbers are padded by taking the last 20 characters of a
                ' space, 19 zeros and the value, so Acno 123 gives seventeen zeros then 123.
                mSqlStr = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, ab.Acno, ab.Col1, ab.trndate from ( select x.acno," & _
                        "   'TRN' ||" & _
                        "   '000001' ||" & _
                        "   substr((select nvl(BsrCode,' ') from Branchmaster where code = x.branchcode) || rpad(' ',7,' '),1,7) ||" & _
                        "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) ||" & _
                        "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) ||" & _
                        "  to_char(x.trndate,'DD') ||" & _
                        "     to_char(x.trndate,'MM') ||" & _
                        "   to_char(x.trndate,'YYYY') ||" & _
                        "    'C' ||" & _
                        "      NVL(case  when  x.crdr < 4 then 'C' end ,'D') ||" & _
                        "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) ||" & _
                        "  substr(x.CurrencyCode || rpad(' ',3,' '),1,3) ||" & _
                        "  'X' ||" & _
                        "        substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 , x.trndate  from " & _
                        tblName & " x" & _
                        " where Acno in (select " & _
                        "  Acno from " & tblName & _
                        "   where acno between " & pFAcno & " and " & pTAcno & _
                        "   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                        "'   and crdr " & strCrdr2 & " and   NVL(status,0)=0 and type < 26 and authorised= 1   " & _
                        " Group by acno ) " & _
                        " and x.crdr " & strCrdr2 & " and   NVL(x.status,0)=0 and x.type < 26 and x.authorised= 1   " & _
                        " and x.acno between " & pFAcno & " and " & pTAcno & " " & _
                        " and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) _
                        & "' and '" & GetDateStringForSQL(pTDate, False) & "'  "
            Else
                ' Col1 layout, 1-based: 1-3 'TRN', 4-9 serial, 10-29 BsrCode, 30-49 Acno
                ' right-aligned, 50-59 yyyy-mm-dd, 60-79 Auto, 80 mode, 81 C or D, 82-101 amount,
                ' 102-104 currency, fixed fillers up to 229, then 230-279 particulars. The SQL
                ' Server CSV offsets below depend on this layout. The amount is rounded to a whole
                ' number and zero-padded to 20, so 1500.50 becomes 1501. In the mode CASE crdr 2
                ' and 5 give 'A', 3 and 6 give 'B'. An account can also
                ' qualify through a strCrdr3 row that shares a tdbatchnumber with an authorised
                ' fund transfer on a branchhoaccounts account with the same date and amount, where
                ' branchcode differs from transactioncode. Only accounts with an AccountFreez
                ' entry dated in the range are kept, and this filter exists on SQL Server only.
                mSqlStr = " select IDENTITY(int, 1,1) AS Auto, ab.Acno, ab.Col1, ab.trndate Into " & TempTable & " from ( select x.acno," & _
                        "   left(isnull('TRN','') + space(3),3) +" & _
                        "   left(isnull('000001','') + space(6),6) +" & _
                        "   left((select isnull(BsrCode,'') from Branchmaster where code = x.branchcode) + space(20),20) +" & _
                        "   Right(space(20) + rtrim(ltrim(convert(char(20),x.Acno))),20) +" & _
                        "      Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(x.trnDate)),'')     )),4) + '-' +" & _
                        "   Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(x.trnDate)),'')   )),2) + '-' +" & _
                        "   Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(x.trnDate)),'')   )),2) +" & _
                        "     Right(space(20) + rtrim(ltrim(convert(char(20),x.Auto))),20) +" & _
                        "     left(case when x.crdr in(1 , 4) then 'C' when x.crdr in(2 , 5) then 'A' when x.crdr in(3 , 6) then  'B' else 'Z' End  + space(1),1) +" & _
                        "       isnull(case  when  x.crdr < 4 then 'C' end ,'D')  +" & _
                        "       Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace((convert(int,round(x.Amount,0))),'.','')))),20) +" & _
                        "     left(isnull(x.CurrencyCode,'') + space(3),3) +" & _
                        "       left(isnull('ZZ','') + space(2),2) +" & _
                        "        left(space(30),30) +" & _
                        "        left(isnull('ZZ','') + space(2),2) +" & _
                        "        left('0' + space(20),20) +" & _
                        "        left('0' + space(10),10) +" & _
                        "        left(isnull('X','') + space(1),1) +" & _
                        "        left(space(60),60) +" & _
                        "        left(isnull(x.Particulars,'') + space(50),50) as Col1 , x.trndate   " & _
                        " from " & _
                        tblName & " x" & _
                        " where Acno in (select " & _
                        "  Acno from " & tblName & " a " & _
                        " where acno between " & pFAcno & " and " & pTAcno & _
                        "   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                        "'   and (crdr " & strCrdr2 & " or  " & _
                        "        (tdbatchnumber in(   select tdbatchnumber from  " & tblName & " " & _
                        " where  crdr " & strCrdr2 & " And type < 26 and status = 0    " & _
                        " and trndate = a.trndate and a.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0  " & _
                        " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                        "'   and acno in (select hoaccountnumber from branchhoaccounts))    and crdr " & strCrdr3 & _
                        " and branchcode <> transactioncode and " & _
                        "  acno  not in (select hoaccountnumber from branchhoaccounts)    and trnDate Between '" & GetDateStringForSQL(pFDate, False) _
                       & "' and '" & GetDateStringForSQL(pTDate, False) & "'   and acno between " & pFAcno & " and " & pTAcno & _
                       "   And type < 21 and status = 0 and isnull(authorised,0)=1  And acno < 9999000000000)  ) and   " & _
                       GetIsNullForSQL() & "(status,0)=0 and type < 26 and authorised= 1   " & _
                       " Group by acno )  and (x.crdr " & strCrdr2 & "  or  " & vbTab & _
                       "(x.tdbatchnumber in(   select tdbatchnumber from  " & tblName & "  where " & _
                       " crdr " & strCrdr2 & "  And type < 26 and status = 0    " & _
                       " and trndate = x.trndate and x.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0  " & _
                       " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                       "'   and acno in (select hoaccountnumber from branchhoaccounts))    and crdr " & strCrdr3 & _
                       " and branchcode <> transactioncode and    acno  not in (select hoaccountnumber from " & _
                       "branchhoaccounts)    and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'   and acno between " & pFAcno & " and " & pTAcno & _
                       "   And type < 21 and status = 0 and isnull(authorised,0)=1  And acno < 9999000000000  )  )and   " & _
                       GetIsNullForSQL() & "(x.status,0)=0 and x.type < 26 and x.authorised= 1   " & _
                       " and x.acno between " & pFAcno & " and " & pTAcno & _
                       "  and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & _
                       GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                        "'   and x.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & _
                       GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  and isnull(b.status,0) = 0) "
            End If
            ' Appended to the open where clause of the main select, so the limit applies to each
            ' row rather than to account totals. With the default of zero no condition is added.
            If TrnLimitAmount > 0 Then
                mSqlStr = mSqlStr & " and x.amount > " & TrnLimitAmount
            End If

            'Enter the caluse "#If not ExcludeCBSTokenCard Then" and "#End If" OR compilter directive to exlude the token card related code
            'when a new  project is to be created
#If Not ExcludeCBSTokenCard Then
            'TokenCard Part
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' UNION ALL adds the token card rows without removing any that already match the
                ' main part. These rows take BsrCode from mBranchCode rather than from each row's
                ' own branch, and they need fundstrf 1, a branch different from the transaction
                ' code, actype outside 1 and 2, and a non-'0' tokenid.
                mSqlStr = mSqlStr & _
                    " Union All Select x.acno,  " & _
                    " 'TRN' ||  " & _
                    " '000001' || " & _
                    " substr((select nvl(BsrCode,' ') from Branchmaster where code = " & mBranchCode & ") || rpad(' ',7,' '),1,7) || " & _
                    " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) || " & _
                    " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) || " & _
                    " to_char(x.trndate,'DD') ||    " & _
                    " to_char(x.trndate,'MM') ||  " & _
                    " to_char(x.trndate,'YYYY') ||   " & _
                    " 'C' ||     " & _
                    " NVL(case  when  x.crdr < 4 then 'C' end ,'D') || " & _
                    " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) || " & _
                    " substr(x.CurrencyCode || rpad(' ',3,' '),1,3) || " & _
                    " 'X' ||       " & _
                    " substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 , x.trndate  from " & _
                    tblName & " x where Acno in (select acno from " & tblName & _
                    " where fundstrf  = 1   and branchcode <> transactioncode   and acno between " & pFAcno & " and " & pTAcno & _
                    " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                    "'  and crdr in   " & strCrdr1 & "  and   NVL(status,0)=0 and type < 26 " & _
                    "  and authorised= 1  and actype not in(1,2) and NVL(tokenid,'0') <> '0'  " & _
                    " Group by acno  ) " & _
                    " and x.crdr in  " & strCrdr1 & "  and   NVL(x.status,0)=0 and x.type < 26  " & _
                    " and x.authorised= 1  and x.acno between " & pFAcno & " and " & pTAcno & _
                    " and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & _
                    GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & _
                    "'  and x.fundstrf  = 1 and x.branchcode <> x.transactioncode  " & _
                    " and x.actype not in(1,2) and NVL(x.tokenid,'0') <> '0'  "
            Else
                'End Of TokenCard Part
            End If
            ' On Oracle this limits the token card rows. On SQL Server no token card part is
            ' added, so it repeats the same condition on the main select, which does not change
            ' which rows are returned.
            If TrnLimitAmount > 0 Then
                mSqlStr = mSqlStr & " and x.amount > " & TrnLimitAmount
            End If
#End If


            ' Closes the derived table ab that was opened in whichever CREATE or SELECT INTO
            ' statement was built, and sorts the rows by account and date.
            mSqlStr = mSqlStr & " ) ab Order by ab.acno,ab.trnDate "
            ExecuteQuery(mSqlStr, True, 180)

            ' Inner calls made for pCrdr 4 stop here; the outer call reads the merged table.
            If blnInsert = True Then
                Return Nothing
            End If

EndMe:
            ' Results are always read from ARFTRN, whatever table the current call built, and the
            ' shared field is reset to that name for later calls.
            TempTable = "ARFTRN"
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Replaces the fixed serial in positions 4-9 with Auto padded to six digits. For
                ' Auto 42, ' 00000' followed by '42' is eight characters, and taking the last six
                ' gives '000042'. Position 10 onward is kept as it is.
                mSqlStr = "select substr(col1,1,3) || " & "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5)  " & _
                  "  || substr(col1,10,99) from " & TempTable & " Order by acno,trnDate"
            Else

                ' Drops the TRN prefix and serial, then puts Auto right-aligned in six spaces and
                ' the value 1 right-aligned in eight in front of Col1 from position 10. For
                ' example, Auto 42 gives four spaces followed by 42.
                mSqlStr = " select  Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) " & _
                          "+Right(space(8) + rtrim(ltrim(convert(char(8),1))),8)  + substring(col1,10,284)" & _
                          " from  " & TempTable & "  Order by acno,trnDate "
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each column is cut from Col1 by offset, so these positions must stay in step
                ' with the Oracle layout described above. Auto is zero-padded to six digits,
                ' matching the returned rows.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvCol1Trn," & _
                                                 "lpad(to_char(Auto),6,'0') as csvCol2Auto, " & _
                                                 " substr(col1,10,7) as csvCol3BsrCode, " & _
                                                 " substr(col1,17,20) as csvCol4AcNo, " & _
                                                 " substr(col1,37,20) as csvCol5Auto, " & _
                                                 " substr(col1,57,8) as csvCol6dd7mm8yyyy, " & _
                                                 " substr(col1,65,1) as csvCol9C, " & _
                                                 " substr(col1,66,1) as csvCol10CD, " & _
                                                 " substr(col1,67,20) as csvCol1Amount, " & _
                                                 " substr(col1,87,3) as csvCol12Curr, " & _
                                                 " substr(col1,90,2) as csvCol13X " & _
                                                 " from ARFTRN Order by acno,trnDate ", "", True)
            Else
                ' mReportSrNo is written as a constant text column on every row, and the empty
                ' columns only hold places in the CSV layout. Commas in the particulars are
                ' replaced with spaces, so the text cannot split a comma-separated line.
                dtCSV = OpenDataTable(" select Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6) as csvCol2Auto, '" & CStr(mReportSrNo) & "' as csvCol3RepSrNo, " & _
                    " substring(col1,10,20) as csvBsrCode, " & _
                    " substring(col1,30,20) as csvAcNo,  " & _
                    " substring(col1,50,10) as csvTrnDate,  " & _
                    " substring(col1,60,20) as csvTrnId,  " & _
                    " substring(col1,80,1) as csvTrnMode,  " & _
                    " substring(col1,81,1) as csvCrDr, " & _
                    " substring(col1,82,20) as csvAmount,  " & _
                    " substring(col1,102,3) as csvCurr,  " & _
                    " '' as csvProductType, " & _
                    " '' as csvIdentifire,  " & _
                    " '' as csvTransactionType, " & _
                    " '' as csvUnits, " & _
                    " '' as csvRate,  " & _
                    " substring(col1,164,1) as csvDesposOfFund,  " & _
                    " '' as csvInstName, " & _
                    " '' as csvInstRefNo,  " & _
                    " '' as csvInstDummy,  " & _
                    " replace(substring(col1,230,50),',',' ') as csvCol14Parti  " & _
                    " from ARFTRN Order by acno,trnDate  ", "", True)
            End If

            ' The returned table comes from the statement built at EndMe, which reads the same
            ' ARFTRN rows as dtCSV.
            GetCBSTRNNew = OpenDataTable(mSqlStr, "", True)

            Return GetCBSTRNNew

        Catch ex As Exception
            ' Errors are wrapped with the method and module names before being rethrown. The
            ' Finally block still runs before the exception leaves the method.
            Throw LANVOVEXError(ex, "GetCBSTRNNew", gModuleName, True)
        Finally
            ' This runs on every exit, including the early Nothing return of the inner calls, so
            ' no union view or copied table outlives a call. Errors during cleanup are ignored so
            ' they cannot hide the result or the original exception.
            Try
                DropView("CashTrnView", True)
                DropTableExist("tmptable", True)
            Catch ex As Exception
            End Try
        End Try

    End Function
End Class
