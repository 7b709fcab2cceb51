' Builds a fixed-width, 100-character record for each qualifying cash or transfer transaction of
' accounts in a number range, where an account qualifies when its qualifying amounts in a date
' range total at least 1,000,000. GetCBSTRN first chooses a source: Dailytransactions, one monthly
' table, or a union view of several monthly tables copied into tmptable. It then runs a
' database-specific CREATE TABLE AS or SELECT INTO that writes numbered rows into the work table
' named by the TempTable field, and reads CBSTRN back with Auto spliced into each record. The
' ByRef dtCSV receives the same fields split into columns. pCrdr 4 runs the credit and debit
' builds as nested calls and merges them, and every call drops tmptable and CashTrnView in
' Finally.
Imports Solroza.Banking.CBS.CBSData.clsGen
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dCashTransfer
    Inherits clsCommon
#Region " Fetch Coloumns "
    ''' <summary>
    ''' Work table the current build writes into. It is set at the start of each GetCBSTRN call from
    ''' blnInsert and pCrdr, read by the CREATE statements, and reset to CBSTRN before the
    ''' read-back. Because it is instance state, the nested calls of a pCrdr 4 merge change it for
    ''' their caller.
    ''' </summary>
    Dim TempTable As String = ""

    ''' <summary>
    ''' pFAcno to pTAcno and pFDate to pTDate are inclusive ranges. pCrdr selects cash credits (1),
    ''' cash debits (2), both (3), or a merged run of 1 and 2 (4). With blnInsert set, the method
    ''' only builds its work table and returns Nothing. Otherwise it returns one record per row and
    ''' fills dtCSV with the split fields.
    ''' </summary>
    Public Function GetCBSTRN(
                                    ByVal pFAcno As Double,
                                    ByVal pTAcno As Double,
                                    ByVal pFDate As Object,
                                    ByVal pTDate As Object,
                                    ByVal pFAmt As Decimal,
                                    ByVal pTAmt As Decimal,
                                    ByVal pCrdr As Integer,
                                    ByVal WorkingDate As Date,
                                    Optional ByVal TrnLimitAmount As Double = 0,
                                    Optional ByVal blnInsert As Boolean = False,
                                    Optional ByRef dtCSV As DataTable = Nothing
                ) As DataTable

        Dim tableName As String
        Dim savSQL As String
        ' CR is a complete IN clause of cash crdr codes, and CR_T and DR_T hold the matching
        ' transfer codes. CR_T is a bare list because the SQL writes its own "in" before it,
        ' whereas DR_T already contains "in".
        Dim CR As String = ""
        Dim CR_T As String = ""
        Dim DR_T As String = ""
        Dim PurposeCodeM2 As Integer
        Dim intDailyTable As Integer
        Dim StrSQL1 As String = ""
        Dim strRet As String

        ' A normal call and a pCrdr 1 insert build CBSTRN. A pCrdr 2 insert builds CBSTRNTMP, so
        ' the second pass of a merge cannot overwrite the first pass's rows. The table is dropped
        ' first because the build statements create it afresh.
        If Not blnInsert Then
            TempTable = "CBSTRN"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then
                DropTableExist(TempTable, True)
            End If
        ElseIf pCrdr = 1 Then
            TempTable = "CBSTRN"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then
                DropTableExist(TempTable, True)
            End If
        ElseIf pCrdr = 2 Then
            TempTable = "CBSTRNTMP"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then
                DropTableExist(TempTable, True)
            End If
        End If

        Dim fmonth As String
        Dim tmonth As String
        Dim wmonth As String
        Dim fyear As String
        Dim tyear As String
        Dim wyear As String
        Dim fret As Object
        Dim tret As Object
        Dim wret As Object
        Try
            ' Mid turns the account number into text, takes the first four characters, and the
            ' result is implicitly converted to Integer. For example, pFAcno 1234500000001 gives
            ' 1234, which the Oracle transfer block uses as the branch code for its BsrCode
            ' lookup.
            PurposeCodeM2 = Mid(pFAcno, 1, 4)

            ' The crdr test in the record (crdr < 4) marks codes 1 and 3 as 'C' and codes 4 and 6
            ' as 'D'.
            If pCrdr = 1 Then
                StrSQL1 = " d.crdr in (1) "
                CR = " in (1) "
                CR_T = " (3) "
                DR_T = " in  (3) "
            ElseIf pCrdr = 2 Then
                StrSQL1 = " d.crdr in (4) "
                CR = " in (4) "
                CR_T = " (6) "
                DR_T = " in  (6) "
            ElseIf pCrdr = 3 Then
                StrSQL1 = " d.crdr in (1,4) "
                CR = " in (1,4) "
                CR_T = " (3,6) "
                DR_T = " in (3,6) "
            ElseIf pCrdr = 4 Then
                ' The first nested pass writes credit rows into CBSTRN and the second writes debit
                ' rows into CBSTRNTMP. dtCSV is not passed, and each nested call's Finally drops
                ' tmptable and the view, so each pass rebuilds its own source.
                GetCBSTRN(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 1, WorkingDate, TrnLimitAmount, True)
                GetCBSTRN(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 2, WorkingDate, TrnLimitAmount, True)
                ' Credit rows are appended to the debit rows in CBSTRNTMP, CBSTRN is emptied, and
                ' all rows are reinserted in account, date and old Auto order. This renumbers Auto
                ' as one sequence across both passes, which restart at 1 each. On SQL Server, Auto
                ' is the identity column created by SELECT INTO and TRUNCATE restarts its seed;
                ' Oracle assigns Rownum explicitly.
                ExecuteQuery("Insert into CBSTRNTMP (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from CBSTRN", True, 180)
                ExecuteQuery("Truncate table CBSTRN", True, 180)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("Insert into CBSTRN (Auto,AcNo,Col1,TrnDate) select Rownum,AcNo,Col1,TrnDate from (select AcNo,Col1,TrnDate from CBSTRNTMP Order by AcNo,TrnDate,Auto)", True, 180)
                Else
                    ExecuteQuery("Insert into CBSTRN (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from CBSTRNTMP Order by AcNo,TrnDate,Auto", True, 180)
                End If
                ' The scratch table is removed, and the jump skips the build because CBSTRN is
                ' already complete. Only this outer call fills dtCSV.
                DeleteDummyTable("CBSTRNTMP")
                GoTo ReadTempTable
            End If

            ' The current-day table Dailytransactions is used only when both ends of the range
            ' equal the working date.
            If pFDate = WorkingDate And pTDate = WorkingDate Then
                tableName = "Dailytransactions"
                intDailyTable = 1
            Else
                ' GetMonYearForDate returns month and year joined by "|". Both ends are split this
                ' way so they can be compared for a single-month range.
                strRet = GetMonYearForDate(pFDate)
                fret = Split(strRet, "|")
                fmonth = fret(0)
                fyear = fret(1)

                strRet = GetMonYearForDate(pTDate)
                tret = Split(strRet, "|")
                tmonth = tret(0)
                tyear = tret(1)

                strRet = GetMonYearForDate(WorkingDate)
                wret = Split(strRet, "|")
                wmonth = tret(0)
                wyear = tret(1)

                If fyear = tyear And fmonth = tmonth Then
                    tableName = GetTrnMonthTableName(pFDate, True)
                ElseIf Not fyear = tyear OrElse Not fmonth = tmonth Then
                    ' Exists may have some other table name. Hence it is dropped here specifically.
                    Try
                        Call DropTableExist("tmptable", True)
                        Call DropView("CashTrnView", True)
                    Catch ex As Exception

                    End Try
                    Dim selectStr As String = ""
                    ' The loop starts on the first day of pFDate's month so that pTDate's month is
                    ' included even when pTDate's day is earlier. For 15 Mar to 10 May, fDate
                    ' takes 1 Mar, 1 Apr and 1 May, all on or before 10 May, giving three tables;
                    ' 1 Jun stops the loop.
                    Dim fDate As Date = DateSerial(CDate(pFDate).Year, CDate(pFDate).Month, 1)

                    Dim strSQLTemp As New Text.StringBuilder()

                    While (fDate <= CDate(pTDate))
                        ' The table name is "TRN", the abbreviated month name from MonthName, and
                        ' the four-digit year.
                        selectStr = "TRN" & MonthName(fDate.Month, True) & CStr(fDate.Year) & " "
                        strSQLTemp.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,actype from ")
                        strSQLTemp.Append(selectStr)

                        ' Each monthly select keeps only live, authorised rows in the account
                        ' range. Date and crdr filtering is left to the later queries.
                        strSQLTemp.Append(" where status = 0 and authorised=1 and acno between " & pFAcno & " and " & pTAcno)
                        ' UNION, unlike UNION ALL, removes rows that are identical across the
                        ' monthly selects.
                        strSQLTemp.Append(" union ")

                        fDate = DateAdd(DateInterval.Month, 1, fDate)
                    End While
                    ' Removing the last six characters cuts "union " from the final " union ",
                    ' leaving a complete statement.
                    selectStr = strSQLTemp.ToString.Substring(0, strSQLTemp.ToString.Length - 6)

                    ' The view is copied into tmptable, keeping only the cash and transfer codes
                    ' chosen by pCrdr. On SQL Server, indexes on trndate, Acno and type/status
                    ' back the repeated subqueries that read tmptable.
                    ExecuteQuery("Create View CashTrnView as " & selectStr, True, 180)

                    Select Case DBType
                        Case DataBaseTypeEnum.Oracle
                            ' Only the crdr codes selected by CR and CR_T are copied into tmptable.
                            ExecuteQuery("Create table tmptable as select * from CashTrnView where (crdr " & CR & " or crdr in " & CR_T & ") " & _
                                     " and acno between " & pFAcno & " and " & pTAcno, True, 180)
                        Case DataBaseTypeEnum.SQLSERVER
                            ExecuteQuery("Select * into tmptable  from CashTrnView where (crdr " & CR & " or crdr in " & CR_T & ") " & _
                                     " and acno between " & pFAcno & " and " & pTAcno, True, 180)
                            ExecuteQuery(" create index ix_tmptable_trndate on tmptable (trndate);" & _
                                        "create index ix_tmptable_Acno on tmptable (Acno);" & _
                                        "create index ix_tmptable_type on tmptable (Type,status); ", True, 180)
                    End Select
                    tableName = "tmptable"
                End If
            End If

            If DBType = DataBaseTypeEnum.Oracle Then

                ' Col1 layout by position: 1-3 'TRN', 4-9 '000001' (replaced by Auto at
                ' read-back), 10-16 padded BsrCode of the row's branch, 17-36 Acno, 37-56 source
                ' Auto, 57-64 DDMMYYYY, 65 'C', 66 C/D, 67-86 whole amount, 87-89 currency, 90
                ' 'X', 91-100 particulars. The Having subquery lists every matching row of an
                ' account once its matching amounts reach 1,000,000. For example, rows of 600000
                ' and 450000 total 1050000, so both are listed, while a single row of 900000 is
                ' not.
                savSQL = " Create Table " & TempTable & " as " & _
                         "select cast(Rownum as Number(10)) AS Auto, ab.Acno, ab.Col1, ab.trndate from ( select x.acno,  " & _
                         " 'TRN' ||  " & _
                         " '000001' ||  " & _
                         " substr((select nvl(BsrCode,' ') from Branchmaster where code = x.branchcode) || rpad(' ',7,' '),1,7) || " & _
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) || " & _
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) || " & _
                         " to_char(x.trndate,'DD') ||    " & _
                         " to_char(x.trndate,'MM') ||  " & _
                         " to_char(x.trndate,'YYYY') ||   " & _
                         " 'C' || " & _
                         "     NVL(case  when  x.crdr < 4 then 'C' end ,'D') || " & _
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) || " & _
                         " substr(x.CurrencyCode || rpad(' ',3,' '),1,3) || " & _
                         " 'X' ||     " & _
                         "   substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 , x.trndate " & _
                         " from " & tableName & " x where Acno in (select " & _
                             "  Acno from " & tableName & "   where acno between " & pFAcno & " and " & pTAcno & _
                             "   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                             "  and crdr " & CR & " and   NVL(status,0)=0 and type < 26 and authorised= 1    " & _
                             "Group by acno Having Sum(Amount) >= 1000000)  and x.crdr " & CR & " and   NVL(x.status,0)=0 and x.type < 26 and x.authorised= 1    " & _
                             "and x.acno between " & pFAcno & " and " & pTAcno & " " & _
                           " and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  "

            Else

                ' Same 100-character layout on SQL Server. Right('000…'+x,20) right-justifies
                ' numbers: an amount of 1500000.60 rounds to 1500001 and becomes
                ' 00000000000001500001. Besides cash rows, it takes DR_T transfer rows whose
                ' tdbatchnumber matches a cash row on a branchhoaccounts account with the same
                ' date and amount and fundstrf <> 0. Those transfer rows must also have branchcode
                ' differing from transactioncode, type below 21, and a non-head-office account
                ' below 9999000000000. The Having subquery and the outer filter repeat this
                ' condition, so the total and the listed rows cover the same rows.
                savSQL = " select IDENTITY(int, 1,1) AS Auto, ab.Acno, ab.Col1, ab.trndate Into " & TempTable & " from " & _
                          "( select x.acno,  " & _
                                    " left(isnull('TRN','') + space(3),3) +  " & _
                                    " left(isnull('000001','') + space(6),6) +  " & _
                                    " left((select isnull(BsrCode,'') from Branchmaster where code = x.branchcode) + space(7),7) +  " & _
                                    " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),x.Acno))),20) +  " & _
                                "    Right('00000000000000000000' + rtrim(ltrim(convert(char(20),x.Auto))),20) + " & _
                                "    Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(x.trnDate)),'')   )),2) + " & _
                                "    Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(x.trnDate)),'')   )),2) + " & _
                                "    Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(x.trnDate)),'')     )),4) + " & _
                                "   left(isnull('C','') + space(1),1) + " & _
                                "      isnull(case  when  x.crdr < 4 then 'C' end ,'D')  + " & _
                                "      Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace((convert(int,round(x.Amount,0))),'.','')))),20) + " & _
                                "    left(isnull(x.CurrencyCode,'') + space(3),3) + " & _
                                "      left(isnull('X','') + space(1),1) +  " & _
                                "      left(isnull(x.Particulars,'') + space(10),10) as Col1 , x.trndate " & _
                                "   from " & tableName & " x where Acno in (select " & _
                                "  Acno from " & tableName & " a " & _
                                " where acno between " & pFAcno & " and " & pTAcno & _
                                "   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                                "  and (crdr " & CR & " or " & _
                                "         (tdbatchnumber in( " & _
                                "  select tdbatchnumber from  " & tableName & "  where  crdr " & CR & _
                                " And type < 26 and status = 0    " & _
                                " and trndate = a.trndate and " & _
                                "a.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0  " & _
                                " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                                "  and acno in (select hoaccountnumber from branchhoaccounts))   " & _
                                " and crdr " & DR_T & " and branchcode <> transactioncode and  " & _
                                " acno  not in (select hoaccountnumber from branchhoaccounts)   " & _
                                " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  " & _
                                " and acno between " & pFAcno & " and " & pTAcno & _
                                "   And type < 21 and status = 0 and isnull(authorised,0)=1 " & _
                                " And acno < 9999000000000)  ) and   " & GetIsNullForSQL() & "(status,0)=0 and type < 26 and authorised= 1  " & _
                                "  Group by acno Having Sum(Amount) >= 1000000)  and (x.crdr " & CR & "  " & _
                                "or  " & vbTab & "(x.tdbatchnumber in(  " & _
                                " select tdbatchnumber from  " & tableName & "  where  crdr " & CR & _
                                "  And type < 26 and status = 0    " & _
                                " and trndate = x.trndate and x.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0  " & _
                                " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                                "  and acno in (select hoaccountnumber from branchhoaccounts))    and crdr " & DR_T & " and branchcode <> transactioncode and   " & _
                                " acno  not in (select hoaccountnumber from branchhoaccounts)   " & _
                                " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  " & _
                                " and acno between " & pFAcno & " and " & pTAcno & _
                                "   And type < 21 and status = 0 and isnull(authorised,0)=1 " & _
                                " And acno < 9999000000000  )  )and   " & GetIsNullForSQL() & "(x.status,0)=0 and x.type < 26 and x.authorised= 1    " & _
                                "and x.acno between " & pFAcno & " and " & pTAcno & _
                                "  and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  "

            End If
            ' The limit joins only the outer filter of the block just built. The Having subquery
            ' ignores it, so with a limit of 50000, a 40000 row still counts toward the 1,000,000
            ' total but is not listed.
            If TrnLimitAmount > 0 Then
                savSQL = savSQL + " and x.amount > " & TrnLimitAmount
            End If

            If DBType = DataBaseTypeEnum.Oracle Then

                ' Oracle only: the union adds transfer rows (CR_T codes) with fundstrf 1,
                ' branchcode differing from transactioncode, actype other than 1 or 2, and a
                ' tokenid other than '0', when those rows alone reach 1,000,000 per account.
                ' BsrCode comes from PurposeCodeM2 rather than the row's branch. rpad(' ',20,'0')
                ' gives a space and nineteen zeros; appending the number and keeping the last 20
                ' characters turns Acno 12345 into 00000000000000012345.
                savSQL = savSQL + _
                  " Union All Select x.acno,  " & _
                         " 'TRN' ||  " & _
                         " '000001' || " & _
                         " substr((select nvl(BsrCode,' ') from Branchmaster where code = " & PurposeCodeM2 & ") || rpad(' ',7,' '),1,7) || " & _
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) || " & _
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) || " & _
                         " to_char(x.trndate,'DD') ||    " & _
                         " to_char(x.trndate,'MM') ||  " & _
                         " to_char(x.trndate,'YYYY') ||   " & _
                         " 'C' || " & _
                         "     NVL(case  when  x.crdr < 4 then 'C' end ,'D') || " & _
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) || " & _
                         " substr(x.CurrencyCode || rpad(' ',3,' '),1,3) || " & _
                         " 'X' ||     " & _
                         "   substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 , x.trndate " & _
                           " from " & tableName & " x where Acno in (select acno from " & tableName & " where" & _
                             " fundstrf  = 1  " & _
                           " and branchcode <> transactioncode  " & _
                           " and acno between " & pFAcno & " and " & pTAcno & _
                             " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'" & _
                           "  and crdr in   " & CR_T & _
                           "  and   NVL(status,0)=0 and type < 26   " & _
                           "and authorised= 1  and actype not in(1,2) and NVL(tokenid,'0') <> '0'   Group by acno Having Sum(Amount) >= 1000000 )  and x.crdr in  " & CR_T & _
                           "  and   NVL(x.status,0)=0 and x.type < 26   and x.authorised= 1  and x.acno between " & pFAcno & " and " & pTAcno & _
                           " and x.actype not in (select code from accounttype where subtypeind=5)  and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  " & _
                           "and x.fundstrf  = 1 and x.branchcode <> x.transactioncode   and x.actype not in(1,2) and NVL(x.tokenid,'0') <> '0'  "

            End If
            ' Applies the same limit to the outer rows of the Oracle transfer block.
            If TrnLimitAmount > 0 Then
                savSQL = savSQL + " and x.amount > " & TrnLimitAmount
            End If

            ' Closes the derived table ab that both database variants open after their select
            ' list, and orders rows by account and date.
            savSQL = savSQL + " ) ab Order by ab.acno,ab.trnDate "
            ExecuteQuery(savSQL, True, 180)

            ' Nested calls from a pCrdr 4 merge stop here. Their Finally block still drops
            ' tmptable and the view.
            If blnInsert Then
                Return Nothing
            End If
ReadTempTable:
            ' The read-back always uses CBSTRN, where both a normal build and a merge leave their
            ' rows.
            TempTable = "CBSTRN"
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Positions 4-9 are replaced by Auto padded to six digits, and the rest is kept
                ' from position 10. For example, Auto 42 gives "TRN000042" followed by the
                ' original characters 10 to 100, so each record stays 100 characters.
                savSQL = "select substr(col1,1,3) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), " & _
                    "length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5)  " & _
                  "  || substr(col1,10,99) from " & TempTable & " Order by acno,trnDate"

            Else
                savSQL = "select substring(col1,1,3) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)  " & _
                  "  + substring(col1,10,99) from " & TempTable & " Order by acno,trnDate"
            End If

            ' The substring offsets follow the Col1 layout, with Auto padded as in the record.
            ' Commas in the particulars become spaces so the field cannot break a comma-separated
            ' line.
            If DBType = DataBaseTypeEnum.Oracle Then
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

            ' The returned table has a single column of records, in the same account and date
            ' order as dtCSV, so the rows of the two tables line up.
            Return OpenDataTable(savSQL, "", True)

        Catch ex As Exception
            ' The error is wrapped with the method name and gModuleName and rethrown. Finally
            ' still runs.
            Throw LANVOVEXError(ex, "GetCBSTRN", gModuleName, True)

        Finally
            ' Cleanup runs after success, after an error and after the early Return. Drop errors
            ' are ignored, for example when a daily or single-month source never created tmptable
            ' or the view.
            Try
                Call DropView("CashTrnView", True)
                Call DropTableExist("tmptable", True)
            Catch ex As Exception
            End Try
        End Try

    End Function

#End Region

End Class
