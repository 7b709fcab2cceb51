' Builds a fixed-width transaction extract for an account-number range and a date range, stages it
' in the CBSTRN table, and returns it as one string per row. The same fields come back split into
' columns through dtCSV. GetCBSTRN first picks a source table by date span: the daily table, one
' month table, or a union view over several monthly TRN tables copied into tmptable. It then
' creates CBSTRN or CBSTRNTMP with Auto, AcNo, a 100-character Col1 and TrnDate. pCrdr selects
' credit codes 1-3, debit codes 4-6 or both, and the value 4 merges a credit pass and a debit pass
' that the method runs by calling itself. Oracle and SQL Server get separate SQL text throughout.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Partial Class dSTRCashTransfer
    Inherits clsCommon
    ''' <summary>
    ''' Module name passed with every error to LANVOVEXError.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSTRCashTransfer"

    ''' <summary>
    ''' Name of the staging table for the current pass. It is set by the table-setup step, shared
    ''' with the recursive calls of merge mode, and reset to CBSTRN before the final read.
    ''' </summary>
    Private TempTable As String = ""

    ''' <summary>
    ''' When blnInsert is True it returns Nothing right after staging its table; otherwise it
    ''' returns the formatted rows. The account range and date range are inclusive BETWEEN bounds. A
    ''' TrnLimitAmount above zero keeps only amounts strictly above it. dtCSV is filled only on the
    ''' reading path.
    ''' </summary>
    Public Function GetCBSTRN(ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pFDate As Object _
    , ByVal pTDate As Object, ByVal pFAmt As Decimal, ByVal pTAmt As Decimal, ByVal pCrdr As Integer, WorkingDate As Date _
    , Optional ByVal TrnLimitAmount As Double = 0, Optional ByVal blnInsert As Boolean = False, Optional ByRef dtCSV As DataTable = Nothing) As DataTable

        Dim qry As String = String.Empty
        Dim crWhere As String = String.Empty
        Dim drWhere As String
        Dim sCrdr As String
        Dim tCrdr As String = String.Empty
        Dim tabName As String

        ' Each pass drops its target first because the CREATE TABLE or SELECT INTO below needs the
        ' name free. A non-insert call always targets CBSTRN. The insert passes of merge mode put
        ' credits in CBSTRN and debits in CBSTRNTMP, so the two sets can be combined afterwards.
        If Not blnInsert Then
            TempTable = "CBSTRN"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then DropTableExist(TempTable, True)
        ElseIf pCrdr = 1 Then
            TempTable = "CBSTRN"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then DropTableExist(TempTable, True)
        ElseIf pCrdr = 2 Then
            TempTable = "CBSTRNTMP"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then DropTableExist(TempTable, True)
        End If

        Try
            Dim ft As Integer
            Dim ttab As String
            Dim ftab As String
            Dim AcType As Integer
            Dim strTdate As String
            Dim strFdate As String

            ' Takes the first four characters of the from-account number as an integer; for
            ' example, 1001200000123 gives 1001. Only the Oracle fund-transfer SELECT uses it, as
            ' the Branchmaster code for the BsrCode lookup.
            AcType = Mid(pFAcno, 1, 4)
            ' sCrdr, tCrdr and drWhere hold the same code set in the shapes their SQL positions
            ' need. sCrdr follows a column name, tCrdr follows "in", and drWhere follows the
            ' unqualified crdr inside the batch clause.
            If pCrdr = 1 Then
                crWhere = " d.crdr in (1,2,3) "
                sCrdr = " in (1,2,3) "
                tCrdr = " (1,2,3) "
                drWhere = " in  (1,2,3) "
            ElseIf pCrdr = 2 Then
                crWhere = " d.crdr in (4,5,6) "
                sCrdr = " in (4,5,6) "
                tCrdr = " (4,5,6) "
                drWhere = " in  (4,5,6) "
            ElseIf pCrdr = 3 Then
                crWhere = " d.crdr < 7  "
                sCrdr = " < 7 "
                tCrdr = " (1,2,3,4,5,6) "
                drWhere = " in (1,2,3,4,5,6) "

            ElseIf pCrdr = 4 Then
                ' Merge mode first runs two recursive insert passes. They leave credit rows in
                ' CBSTRN and debit rows in CBSTRNTMP. Each pass runs its own Finally cleanup, so
                ' the second pass rebuilds any view or tmptable it needs.
                GetCBSTRN(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 1, WorkingDate, TrnLimitAmount, True)
                GetCBSTRN(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 2, WorkingDate, TrnLimitAmount, True)

                ' Credits are appended to the debit table so both sets sit together, and then
                ' CBSTRN is emptied to be refilled in merged order.
                ExecuteQuery("Insert into CBSTRNTMP (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from CBSTRN", True, 180)
                ExecuteQuery("Truncate table CBSTRN", True, 180)
                ' On Oracle, Auto is filled explicitly from Rownum. On SQL Server, CBSTRN's Auto
                ' is the IDENTITY column made by the earlier SELECT INTO, and TRUNCATE restarts it
                ' at 1. Ordering by AcNo, TrnDate and then the CBSTRNTMP Auto interleaves each
                ' account's credits and debits by date.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("Insert into CBSTRN (Auto,AcNo,Col1,TrnDate) select Rownum,AcNo,Col1,TrnDate from (select AcNo,Col1,TrnDate from CBSTRNTMP Order by AcNo,TrnDate,Auto)", True, 180)
                Else
                    ExecuteQuery("Insert into CBSTRN (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from CBSTRNTMP Order by AcNo,TrnDate,Auto", True, 180)
                End If
                DeleteDummyTable("CBSTRNTMP")

            End If

            ' pCrdr 4 skips the build and goes straight to reading the merged CBSTRN.
            If pCrdr <> 4 Then

                ' A request covering only the working date reads the Dailytransactions table
                ' directly.
                If pFDate = WorkingDate And pTDate = WorkingDate Then
                    tabName = "Dailytransactions"
                    ft = 1
                Else
                    Dim str As String
                    Dim arr
                    Dim arr1
                    Dim arr2
                    ' GetMonYearForDate returns two parts separated by "|". The parts for the
                    ' from-date and the to-date are compared to see whether the range stays inside
                    ' one month table.
                    str = GetMonYearForDate(CDate(pFDate))
                    arr = Split(str, "|")
                    strFdate = arr(0)
                    ftab = arr(1)

                    str = GetMonYearForDate(CDate(pTDate))
                    arr1 = Split(str, "|")
                    strTdate = arr1(0)
                    ttab = arr1(1)

                    str = GetMonYearForDate(CDate(WorkingDate))
                    arr2 = Split(str, "|")
                    Dim WorkingMonth As String = arr1(0)
                    Dim WorkingMonthName As String = arr1(1)

                    If ftab = ttab And strFdate = strTdate Then
                        tabName = GetTrnMonthTableName(CDate(pFDate), True)
                    Else
                        ' When the range spans months, a view unions every monthly table from the
                        ' from-month through the to-month, and its rows are copied into tmptable.
                        If ftab <> ttab OrElse strFdate <> strTdate Then

                            ' Leftovers from an earlier run are removed first. Failures are
                            ' ignored so that an absent view or table does not stop the build.
                            Try
                                DropTableExist("tmptable", True)
                                DropView("CashTrnView", True)
                            Catch ex As Exception

                            End Try

                            Dim ViewSQL As String

                            ViewSQL = ""

                            Dim tDate As Date
                            ' Starting at day 1 makes the loop include the to-date's month even
                            ' when its day is earlier than the from-date's day. Example with an
                            ' English culture: 15 Jan 2023 to 10 Mar 2023 yields TRNJan2023,
                            ' TRNFeb2023 and TRNMar2023, and then 1 Apr 2023 ends the loop.
                            tDate = DateSerial(CDate(pFDate).Year, CDate(pFDate).Month, 1)

                            Dim str1 As New StringBuilder()

                            Do Until tDate > CDate(pTDate)
                                ViewSQL = "TRN" & MonthName(tDate.Month, True) & tDate.Year & " "
                                str1.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,actype from ")
                                str1.Append(ViewSQL)
                                ' Each month's rows are already limited to status 0, authorised 1
                                ' and the account range, which keeps the view small.
                                str1.Append(" where status = 0 and authorised=1 and acno between " & pFAcno & " and " & pTAcno)

                                ' UNION, as opposed to UNION ALL, also drops identical rows that
                                ' occur across months.
                                str1.Append(" union ")
                                tDate = DateAdd(DateInterval.Month, 1, tDate)
                            Loop

                            ' Every segment ends with " union ", so cutting the last six
                            ' characters removes the final "union " and leaves valid SQL.
                            ViewSQL = str1.ToString.Substring(0, (str1.ToString.Length) - 6)

                            ExecuteQuery("Create View CashTrnView as " & ViewSQL, True, 180)
                            Select Case DBType
                                Case DataBaseTypeEnum.Oracle
                                    ' Every crdr code is copied; the queries below pick the
                                    ' codes of the pass.
                                    ExecuteQuery("Create table tmptable as select * from CashTrnView where acno between " & pFAcno & " and " & pTAcno, True, 180)
                                Case DataBaseTypeEnum.SQLSERVER
                                    ' SQL Server copies the view into tmptable and indexes
                                    ' trndate, acno and type with status, the columns the extract
                                    ' query filters and correlates on.
                                    ExecuteQuery("Select * into tmptable  from CashTrnView where acno between " & pFAcno & " and " & pTAcno, True, 180)
                                    ExecuteQuery(" create index ix_tmptable_trndate on tmptable (trndate);create index ix_tmptable_Acno on tmptable (Acno);create index ix_tmptable_type on tmptable (Type,status); ", True, 180)
                            End Select

                            ' Both later queries read from tabName, so this name must match the
                            ' table created just above.
                            tabName = "tmptable"
                        End If
                    End If

                End If

                ' Col1 is a fixed 100-character record laid out as follows: 1-3 "TRN", 4-9
                ' placeholder "000001", 10-16 BsrCode, 17-36 account number and 37-56 Auto each
                ' zero-padded to 20, 57-64 date as DDMMYYYY, 65 "C", 66 "C" for crdr below 4 else
                ' "D", 67-86 amount rounded to a whole number and zero-padded, 87-89 currency, 90
                ' "X", 91-100 particulars.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle pads with zeros by prefixing a space plus 19 zeros and keeping the
                    ' last 20 characters; account 123 becomes 17 zeros then 123. The grouped
                    ' subquery lists accounts having a matching row, and the outer filter takes
                    ' their matching rows, excluding account types with subtypeind 5.
                    qry = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, ab.Acno, ab.Col1, ab.trndate from (" _
                    & " select x.acno," _
                    & "   'TRN' ||" _
                    & "   '000001' ||" _
                    & "   substr((select nvl(BsrCode,' ') from Branchmaster where code = x.branchcode) || rpad(' ',7,' '),1,7) ||" _
                    & "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) ||" _
                    & "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) ||" _
                    & "  to_char(x.trndate,'DD') ||" _
                    & "     to_char(x.trndate,'MM') ||" _
                    & "   to_char(x.trndate,'YYYY') ||" _
                    & "    'C' ||" _
                    & "      NVL(case  when  x.crdr < 4 then 'C' end ,'D') ||" _
                    & "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) ||" _
                    & "  substr(x.CurrencyCode || rpad(' ',3,' '),1,3) ||" _
                    & "  'X' ||" _
                    & "        substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 , x.trndate  from " & tabName & " x where Acno in (select  " _
                    & " Acno from " & tabName & "   where acno between " & pFAcno & " and " & pTAcno & "   and trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "'" _
                    & "   and crdr " & sCrdr & " and" _
                    & "   NVL(status,0)=0 and type < 26 and authorised= 1    Group by acno )" _
                    & "  and x.crdr " & sCrdr & " and" _
                    & "   NVL(x.status,0)=0 and x.type < 26 and x.authorised= 1" _
                    & "    and x.acno between " & pFAcno & " and " & pTAcno & "  and x.actype not in (select code from accounttype where subtypeind=5)" _
                    & "  and x.trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" _
                    & GetDateStringForSQL(CDate(pTDate), False) & "'  "

                Else
                    ' SQL Server builds Auto through an IDENTITY column in SELECT INTO. Besides
                    ' the crdr test, a row can match through the tdbatchnumber clause, which links
                    ' it to a same-day, same-amount fund-transfer row on a branchhoaccounts
                    ' account. The last clause keeps only accounts with status 10 that have an
                    ' AccountFreez row of status 0 dated in the range.
                    qry = " select IDENTITY(int, 1,1) AS Auto, ab.Acno, ab.Col1, ab.trndate Into " & TempTable & " from (" _
                    & " select x.acno," _
                    & "   left(isnull('TRN','') + space(3),3) +" _
                    & "   left(isnull('000001','') + space(6),6) +" _
                    & "   left((select isnull(BsrCode,'') from Branchmaster where code = x.branchcode) + space(7),7) +" _
                    & "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),x.Acno))),20) +" _
                    & "      Right('00000000000000000000' + rtrim(ltrim(convert(char(20),x.Auto))),20) +" _
                    & "     Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(x.trnDate)),'')   )),2) +" _
                    & "     Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(x.trnDate)),'')   )),2) +" _
                    & "     Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(x.trnDate)),'')     )),4) +" _
                    & "    left(isnull('C','') + space(1),1) +" _
                    & "       isnull(case  when  x.crdr < 4 then 'C' end ,'D')  +" _
                    & "       Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace((convert(int,round(x.Amount,0))),'.','')))),20) +" _
                    & "     left(isnull(x.CurrencyCode,'') + space(3),3) +" _
                    & "       left(isnull('X','') + space(1),1) +" _
                    & "        left(isnull(x.Particulars,'') + space(10),10) as Col1 , x.trndate" _
                    & "    from " & tabName & " x where Acno in (select   Acno from " & tabName & " a  where acno between " _
                    & pFAcno & " and " & pTAcno & "   and trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "'" _
                    & "   and (crdr " & sCrdr & " or" _
                    & "          (tdbatchnumber in(   select tdbatchnumber from  " & tabName & "  where  crdr " & sCrdr & " And type < 26 " &
                    "and status = 0     and trndate = a.trndate and a.amount = amount " &
                    "and isnull(authorised,0)=1 and fundstrf<> 0 " &
                    "  and trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "' " &
                    "  and acno in (select hoaccountnumber from branchhoaccounts))  " &
                    "  and crdr " & drWhere & " and branchcode <> transactioncode and  " &
                    " acno  not in (select hoaccountnumber from branchhoaccounts)  " &
                    "  and trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "' " &
                    "  and acno between " & pFAcno & " and " & pTAcno & " " &
                    "  And type < 21 and status = 0 and isnull(authorised,0)=1  And acno < 9999000000000) " &
                    " ) and   " & GetIsNullForSQL() & "(status,0)=0 and type < 26 and authorised= 1    Group by acno" _
                    & " ) " _
                    & " and (x.crdr " & sCrdr & "  or  " & vbTab _
                    & "(x.tdbatchnumber in(   select tdbatchnumber from  " & tabName & "  where  crdr " & sCrdr & "  And type < 26 " &
                    "and status = 0     and trndate = x.trndate and x.amount = amount " &
                    "and isnull(authorised,0)=1 and fundstrf<> 0 " &
                    "  and trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "' " &
                    "  and acno in (select hoaccountnumber from branchhoaccounts))  " &
                    "  and crdr " & drWhere & " and branchcode <> transactioncode and   " &
                    " acno  not in (select hoaccountnumber from branchhoaccounts)  " &
                    "  and trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "' " &
                    "  and acno between " & pFAcno & " and " & pTAcno & " " &
                    "  And type < 21 and status = 0 and isnull(authorised,0)=1  And acno < 9999000000000  " &
                    ")  " &
                    ")and   " & GetIsNullForSQL() & "(x.status,0)=0 and x.type < 26 and x.authorised= 1   " _
                    & " and x.acno between " & pFAcno & " and " & pTAcno & "  and x.actype not in (select code from accounttype where subtypeind=5) " _
                    & " and x.trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" _
                    & GetDateStringForSQL(CDate(pTDate), False) & "'  " & _
                     " and x.acno in(select b.acno from accounts a,AccountFreez b" & _
                     " where a.acno =b.acno and a.status <> 9 and a.Status = 10" & _
                     " and b.FreezDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" _
                    & GetDateStringForSQL(CDate(pTDate), False) & "' " & _
                     " and isnull(b.status,0) = 0) "

                End If

                ' At this point the limit attaches to the first SELECT, before the Oracle UNION
                ' ALL part is appended.
                If TrnLimitAmount > 0 Then
                    qry &= " and x.amount > " & TrnLimitAmount
                End If

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle adds fund-transfer rows in the same Col1 layout: fundstrf 1,
                    ' branchcode differing from transactioncode, actype not 1 or 2, and a non-zero
                    ' tokenid. Here the BsrCode comes from AcType, the account prefix, and not
                    ' from each row's branchcode.
                    qry &= " Union All Select x.acno,  " _
                    & " 'TRN' ||  " _
                    & " '000001' || " _
                    & " substr((select nvl(BsrCode,' ') from Branchmaster where code = " & AcType & ") || rpad(' ',7,' '),1,7) ||" _
                    & "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) ||" _
                    & "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) ||" _
                    & "  to_char(x.trndate,'DD') ||" _
                    & "     to_char(x.trndate,'MM') ||" _
                    & "   to_char(x.trndate,'YYYY') ||" _
                    & "    'C' ||" _
                    & "      NVL(case  when  x.crdr < 4 then 'C' end ,'D') ||" _
                    & "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) ||" _
                    & "  substr(x.CurrencyCode || rpad(' ',3,' '),1,3) ||" _
                    & "  'X' ||" _
                    & "        substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 , x.trndate  from " & tabName & " x where Acno in (select acno from " & tabName _
                    & " where fundstrf  = 1   and branchcode <> transactioncode   and acno between " & pFAcno _
                    & " and " & pTAcno & " and trnDate Between '" _
                    & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) _
                    & "'  and crdr in   " & tCrdr & "  and   NVL(status,0)=0 and type < 26   and authorised= 1  and actype not in(1,2) and NVL(tokenid,'0') <> '0'   Group by acno  ) " _
                    & " and x.crdr in  " & tCrdr & "  and   NVL(x.status,0)=0 and x.type < 26   and x.authorised= 1  and x.acno between " _
                    & pFAcno & " and " & pTAcno & " and x.actype not in (select code from accounttype where subtypeind=5) " _
                    & " and x.trnDate Between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" _
                    & GetDateStringForSQL(CDate(pTDate), False) & "'  and x.fundstrf  = 1 and " _
                    & "x.branchcode <> x.transactioncode   and x.actype not in(1,2) and NVL(x.tokenid,'0') <> '0'  "


                End If

                ' Applies the amount limit to the last SELECT appended, which on Oracle is the
                ' fund-transfer part.
                If TrnLimitAmount > 0 Then
                    qry &= " and x.amount > " & TrnLimitAmount
                End If
                ' Closes the derived table ab so that the rows come out ordered by account and
                ' then by date.
                qry &= " ) ab Order by ab.acno,ab.trnDate "

                ExecuteQuery(qry, True, 180)

                ' Insert passes stop here and return Nothing, leaving their staging table for the
                ' merge step. The Finally block still drops the view and tmptable.
                If blnInsert Then
                    Exit Function
                End If

            End If


            ' Output is always read from CBSTRN, whatever table this call staged.
            TempTable = "CBSTRN"
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Replaces the "000001" placeholder at positions 4-9 with the row's Auto padded to
                ' six digits. For example, Auto 42 gives "TRN000042" followed by Col1 from
                ' position 10 onward.
                qry = "select substr(col1,1,3) || " &
                 "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5)  " &
                 "  || substr(col1,10,99) from " & TempTable & " Order by acno,trnDate"
            Else
                qry = "select substring(col1,1,3) + " &
                 "Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)  " &
                 "  + substring(col1,10,99) from " & TempTable & " Order by acno,trnDate"
            End If

            ' dtCSV receives the same record cut at the Col1 positions into named columns. Commas
            ' in the particulars become spaces so they cannot split a comma-separated field.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' A substr start of -6 takes the last six characters, which zero-pads Auto the
                ' same way the SQL Server RIGHT call does.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvCol1Trn,substr('000000' || to_char(Auto),-6) as csvCol2Auto, " & _
                 " substr(col1,10,7) as csvCol3BsrCode, " & _
                 " substr(col1,17,20) as csvCol4AcNo, " & _
                 " substr(col1,37,20) as csvCol5Auto, " & _
                 " substr(col1,57,8) as csvCol6dd7mm8yyyy, " & _
                 " substr(col1,65,1) as csvCol9C, " & _
                 " substr(col1,66,1) as csvCol10CD, " & _
                 " substr(col1,67,20) as csvCol1Amount, " & _
                 " substr(col1,87,3) as csvCol12Curr, " & _
                 " substr(col1,90,1) as csvCol13X, " & _
                 " replace(substr(col1,91,10),',',' ') as csvCol14Parti " & _
                 " from CBSTRN Order by acno,trnDate ", "", True)
            Else
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvCol1Trn,Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6) as csvCol2Auto, " & _
                 " substring(col1,10,7) as csvCol3BsrCode, " & _
                 " substring(col1,17,20) as csvCol4AcNo, " & _
                 " substring(col1,37,20) as csvCol5Auto, " & _
                 " substring(col1,57,8) as csvCol6dd7mm8yyyy, " & _
                 " substring(col1,65,1) as csvCol9C, " & _
                 " substring(col1,66,1) as csvCol10CD, " & _
                 " substring(col1,67,20) as csvCol1Amount, " & _
                 " substring(col1,87,3) as csvCol12Curr, " & _
                 " substring(col1,90,1) as csvCol13X, " & _
                 " replace(substring(col1,91,10),',',' ') as csvCol14Parti " & _
                 " from CBSTRN Order by acno,trnDate ", "", True)
            End If
            ' Returns a single string column with no alias, one value per CBSTRN row, in account
            ' and date order.
            Return OpenDataTable(qry, "", True)

        Catch ex As Exception
            ' The exception is passed to LANVOVEXError along with the method and module names, and
            ' its result is thrown.
            Throw LANVOVEXError(ex, "GetCBSTRN", gModuleName, True)

        Finally
            ' Runs after every call, including insert passes and failures. Cleanup errors are
            ' swallowed so they do not replace the result or the original exception.
            Try
                DropView("CashTrnView", True)
                DropTableExist("tmptable", True)
            Catch ex As Exception
            End Try
        End Try

    End Function

End Class
