' Builds a fixed-width transaction extract for an inclusive account-number range and date range,
' writes it into the work table ARFTRN, and hands it back as both single-string lines and a
' column-split table. It first picks a source table: the daily table, one monthly table, or
' several monthly tables merged through the view CashTrnView into tmptable. It then keeps
' authorised, status-0 rows of accounts whose qualifying amounts in the range sum to at least
' 1000000, encoding each row into Col1. Mode 4 calls the method twice in insert mode, once for
' credits and once for debits, and merges both into ARFTRN. The shared member TempTable names the
' work table being built, and CashTrnView and tmptable are dropped at the end of every call.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text

Partial Public Class dCashTransfer : Inherits clsCommon

#Region "Public Functions"

    ' Get Trns for the given account number range,date range,TrnType(DRTrn,CRTrn,All)
    Public Function GetCBSTRNNew(ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pFDate As Object, ByVal pTDate As Object, ByVal pFAmt As Decimal, ByVal pTAmt As Decimal, ByVal pCrdr As Integer, ByVal WorkingDate As Date, Optional ByVal TrnLimitAmount As Double = 0, Optional ByVal blnInsert As Boolean = False, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Short = 0) As DataTable
        ' pCrdr selects the pass: 1 takes crdr 1 rows, 2 takes crdr 4 rows, 3 takes both, and 4
        ' runs the 1 and 2 passes and merges them. pFDate and pTDate go through CDate. A positive
        ' TrnLimitAmount keeps only amounts strictly above it. dtCSV is ByRef and receives the
        ' split columns, and mReportSrNo is written as a literal column.
        Dim BranchTmpTable As Integer
        Dim strSQL As String = String.Empty
        Dim TrnWhere As String = String.Empty
        Dim MonYearStr As String
        Dim TrnTableName As String

        Dim FDate, TDate, TempDate As Object
        Dim FBrCode As Integer

        Dim FMon, FYear, TMon, TYear As String
        Dim WorkTMon, WorkTYear As String
        Dim tbl As DataTable

        ' Two kinds of crdr filter are kept. CSVLiablity selects the main rows, while CSVColCrDr1
        ' and CSVColCrDr2 select the paired fund-transfer leg, whose crdr is two higher. For
        ' example, pCrdr 2 gives " in (4) " and " (6) ".
        Dim CSVColCrDr1, CSVColCrDr2, CSVLiablity As String

        CSVColCrDr1 = String.Empty

        ' The work table is dropped and recreated on every pass, because the later Create Table or
        ' Select Into fails if the table already exists. Insert passes write credits to ARFTRN and
        ' debits to ARFTRNTMP, so the two passes of mode 4 do not overwrite each other.
        If blnInsert = False Then
            TempTable = "ARFTRN"
            DeleteDummyTable(TempTable)
            If TempTable <> "" Then DropTableExist(TempTable, True)
        Else
            If pCrdr = 1 Then
                TempTable = "ARFTRN"
                DeleteDummyTable(TempTable)
                If TempTable <> "" Then DropTableExist(TempTable, True)
            ElseIf pCrdr = 2 Then
                TempTable = "ARFTRNTMP"
                DeleteDummyTable(TempTable)
                If TempTable <> "" Then DropTableExist(TempTable, True)
            End If
        End If

        Try
            ' The branch code is the first four characters of the from-account number as text, so
            ' 1234000000017 gives 1234. Only the Oracle fund-transfer union reads it.
            FBrCode = CInt(Mid(CStr(pFAcno), 1, 4))
            ' Mode 3 widens every filter to both sides, so credit and debit rows come out of one
            ' query instead of two passes.
            If pCrdr = 1 Then
                TrnWhere = " d.crdr in (1) "
                CSVLiablity = " in (1) "
                CSVColCrDr1 = " (3) "
                CSVColCrDr2 = " in  (3) "
            ElseIf pCrdr = 2 Then
                TrnWhere = " d.crdr in (4) "
                CSVLiablity = " in (4) "
                CSVColCrDr1 = " (6) "
                CSVColCrDr2 = " in  (6) "
            ElseIf pCrdr = 3 Then
                'Both CR and DR_Trns
                TrnWhere = " d.crdr in (1,4) "
                CSVLiablity = " in (1,4) "
                CSVColCrDr1 = " (3,6) "
                CSVColCrDr2 = " in (3,6) "
            ElseIf pCrdr = 4 Then 'DR-CR compressing process
                ' Each recursive call runs with blnInsert True, so it only builds its table and
                ' returns Nothing. The credit pass fills ARFTRN and the debit pass fills
                ' ARFTRNTMP.
                GetCBSTRNNew(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 1, WorkingDate, TrnLimitAmount, True, Nothing, 0)
                GetCBSTRNNew(pFAcno, pTAcno, pFDate, pTDate, pFAmt, pTAmt, 2, WorkingDate, TrnLimitAmount, True, Nothing, 0)
                ' ARFTRN rows are appended to ARFTRNTMP, and ARFTRN is then refilled from the
                ' combined set ordered by AcNo, TrnDate and Auto, so that Auto numbers the merged
                ' rows. On Oracle, Auto is a plain column, so rownum is supplied explicitly.
                ExecuteQuery("Insert into ARFTRNTMP (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from ARFTRN", True, 180)
                ExecuteQuery("Truncate table ARFTRN", True, 180)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("Insert into ARFTRN (Auto,AcNo,Col1,TrnDate) select rownum,AcNo,Col1,TrnDate from (select AcNo,Col1,TrnDate from ARFTRNTMP Order by AcNo,TrnDate,Auto)", True, 180)
                Else
                    ExecuteQuery("Insert into ARFTRN (AcNo,Col1,TrnDate) select AcNo,Col1,TrnDate from ARFTRNTMP Order by AcNo,TrnDate,Auto", True, 180)
                End If
                ' After the merge, control skips the query-building block and goes straight to
                ' reading ARFTRN.
                DeleteDummyTable("ARFTRNTMP")
            End If

            If pCrdr <> 4 Then

                ' The daily table is used only when both ends of the range equal the working date.
                ' Any other range, even a single past day, goes to the monthly tables.
                If pFDate = WorkingDate And pTDate = WorkingDate Then     'for same date as Working date
                    TrnTableName = "Dailytransactions"
                    BranchTmpTable = 1
                Else                          ' for different dates
                    'Code for From date
                    MonYearStr = GetMonYearForDate(CDate(pFDate)) 'return from MONTH,YEAR
                    ' GetMonYearForDate returns month and year joined by "|", so the split gives
                    ' the month at index 0 and the year at index 1.
                    FDate = Split(MonYearStr, "|", -1)
                    FMon = FDate(0)
                    FYear = FDate(1)

                    'code for to date 
                    MonYearStr = GetMonYearForDate(CDate(pTDate)) 'return to MONTH,YEAR
                    TDate = Split(MonYearStr, "|", -1)
                    TMon = TDate(0)
                    TYear = TDate(1)

                    'code for working date
                    MonYearStr = GetMonYearForDate(WorkingDate)
                    TempDate = Split(MonYearStr, "|")
                    WorkTMon = TDate(0)
                    WorkTYear = TDate(1)

                    ' A range inside one calendar month reads that month's table directly, with no
                    ' view.
                    If FYear = TYear And FMon = TMon Then
                        TrnTableName = GetTrnMonthTableName(pFDate, True)
                    Else
                        'Code for view
                        If FYear <> TYear OrElse FMon <> TMon Then
                            ' Objects left over from an earlier run are removed first, and errors
                            ' are ignored so that a missing view or table does not stop the run.
                            Try
                                DropTableExist("tmptable", True)
                                DropView("CashTrnView", True)
                            Catch ex As Exception

                            End Try
                            'Create View for DataView
                            Dim strQuery As String = ""
                            Dim tmpDate As Date
                            ' Counting starts on the first of the from-month so that the to-month
                            ' is reached even when the from-day is later than the to-day. A range
                            ' spanning three calendar months appends three selects, each from TRN
                            ' plus the abbreviated month name and the four-digit year.
                            tmpDate = DateSerial(CDate(pFDate).Year, CDate(pFDate).Month, 1)
                            Dim str As New StringBuilder
                            Do Until tmpDate > CDate(pTDate)
                                strQuery = "TRN" & MonthName(tmpDate.Month, True) & tmpDate.Year & " "
                                str.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,actype from ")

                                str.Append(strQuery)
                                str.Append(" where status = 0 and authorised=1 and acno between " & pFAcno & " and " & pTAcno)
                                str.Append(" union ")

                                tmpDate = DateAdd(DateInterval.Month, 1, tmpDate)
                            Loop

                            ' Cutting the last six characters removes the trailing "union " left
                            ' by the final loop pass. Because UNION is used rather than UNION ALL,
                            ' identical rows found in two months collapse into one.
                            strQuery = str.ToString.Substring(0, str.ToString.Length - 6)
                            ExecuteQuery("Create View CashTrnView as " & strQuery, True, 180)

                            ' The view is copied into a real table so that the large query below
                            ' reads stored rows. On SQL Server, indexes on trndate, Acno and
                            ' (Type, status) are added for the repeated subqueries.
                            Select Case DBType
                                Case DataBaseTypeEnum.Oracle
                                    ExecuteQuery("Create table tmptable as select * from CashTrnView where acno between " & pFAcno & " and " & pTAcno, True, 180)
                                Case DataBaseTypeEnum.SqlServer
                                    ExecuteQuery("Select * into tmptable  from CashTrnView where acno between " & pFAcno & " and " & pTAcno, True, 180)
                                    'create index on tmptable for performance
                                    ExecuteQuery(" create index ix_tmptable_trndate on tmptable (trndate);create index ix_tmptable_Acno on tmptable (Acno);create index ix_tmptable_type on tmptable (Type,status); ", True, 180)
                            End Select
                            TrnTableName = "tmptable"

                        End If

                    End If

                End If

                ' Both database branches share the same shape. The outer rows x are kept only if
                ' their account appears in a subquery that groups qualifying rows by acno with
                ' Having Sum(Amount) >= 1000000, and account types whose subtypeind is 5 are
                ' excluded. Derived table ab is closed further down.
                If DBType = DataBaseTypeEnum.Oracle Then

                    ' Col1 layout on Oracle, by position: 1-3 TRN, 4-9 placeholder, 10-16 BsrCode,
                    ' 17-36 Acno and 37-56 Auto (both zero padded to 20), 57-64 DDMMYYYY, 65 C, 66
                    ' C/D, 67-86 amount rounded to whole units, 87-89 currency, 90 X,
                    ' 91-100 Particulars. Acno 12345 becomes 15 zeros followed by 12345.
                    strSQL = " Create Table " & TempTable & " as " & _
                      "select " & _
                      "cast(Rownum as Number(10)) AS Auto, " & _
                      "ab.Acno, " & _
                      "ab.Col1, " & _
                      "ab.trndate " & _
                      "from ( " & _
                      "select x.acno, " & _
                      "  'TRN' || " & _
                      "  '000001' || " & _
                      "  substr((select nvl(BsrCode,' ') from Branchmaster where code = x.branchcode) || rpad(' ',7,' '),1,7) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) || " & _
                      " to_char(x.trndate,'DD') || " & _
                      "    to_char(x.trndate,'MM') || " & _
                      "  to_char(x.trndate,'YYYY') || " & _
                      "   'C' ||  " & _
                      "    NVL(case  when  x.crdr < 4 then 'C' end ,'D') || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) || " & _
                      " substr(x.CurrencyCode || rpad(' ',3,' '),1,3) || " & _
                      " 'X' ||  " & _
                      "  " & _
                      "  " & _
                      "  substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 ," & _
                      " x.trndate " & _
                      " from " & TrnTableName & " x " & _
                      "where Acno in " & _
                      "(select " & _
                      "  Acno " & _
                      "from " & TrnTableName & " " & _
                      "  where acno between " & pFAcno & " and " & pTAcno & " " & _
                      "  and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                      "  and crdr " & CSVLiablity & " and " & _
                      "  NVL(status,0)=0 and type < 26 and authorised= 1 " & _
                      "   Group by acno Having Sum(Amount) >= 1000000) " & _
                      " and x.crdr " & CSVLiablity & " and " & _
                      "  NVL(x.status,0)=0 and x.type < 26 and x.authorised= 1 " & _
                      "   and x.acno between " & pFAcno & " and " & pTAcno & _
                      "  and x.actype not in (select code from accounttype where subtypeind=5) " & _
                      " and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  "

                Else
                    ' SQL Server Col1 layout, by position: 1-3 TRN, 4-9 placeholder, 10-29
                    ' BsrCode, 30-49 Acno right-aligned in spaces, 50-59 date as YYYY-MM-DD, 60-79
                    ' Auto, 80 mode letter, 81 C or D, 82-101 amount rounded and zero-padded,
                    ' 102-104 currency, 105-229 fixed filler, 230-279 Particulars. The mode letter
                    ' is C for crdr 1 or 4, A for 2 or 5, B for 3 or 6, and Z otherwise, so crdr 6
                    ' gives "BD". An amount of 1234.56 becomes 16 zeros followed by 1235.
                    strSQL = " select " & _
                      "IDENTITY(int, 1,1) AS Auto, " & _
                      "ab.Acno, " & _
                      "ab.Col1, " & _
                      "ab.trndate " & _
                      "Into " & TempTable & " " & _
                      "from ( " & _
                      "select x.acno, " & _
                      "  left(isnull('TRN','') + space(3),3) + " & _
                      "  left(isnull('000001','') + space(6),6) + " & _
                      "  left((select isnull(BsrCode,'') from Branchmaster where code = x.branchcode) + space(20),20) + " & _
                      "  Right(space(20) + rtrim(ltrim(convert(char(20),x.Acno))),20) + " & _
                      "     Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(x.trnDate)),'')     )),4) + '-' + " & _
                      "  Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(x.trnDate)),'')   )),2) + '-' + " & _
                      "  Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(x.trnDate)),'')   )),2) +  " & _
                      "   Right(space(20) + rtrim(ltrim(convert(char(20),x.Auto))),20) + " & _
                      "    left(case when x.crdr in(1 , 4) then 'C' when x.crdr in(2 , 5) then 'A' when x.crdr in(3 , 6) then  'B' else 'Z' End  + space(1),1) + " & _
                      "      isnull(case  when  x.crdr < 4 then 'C' end ,'D')  + " & _
                      "      Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace((convert(int,round(x.Amount,0))),'.','')))),20) + " & _
                      "    left(isnull(x.CurrencyCode,'') + space(3),3) + " & _
                      "      left(isnull('ZZ','') + space(2),2) + " & _
                      "       left(space(30),30) + " & _
                      "       left(isnull('ZZ','') + space(2),2) + " & _
                      "       left('0' + space(20),20) + " & _
                      "       left('0' + space(10),10) + " & _
                      "       left(isnull('X','') + space(1),1) + " & _
                      "       left(space(60),60) + " & _
                      "       left(isnull(x.Particulars,'') + space(50),50) as Col1 ," & _
                      " x.trndate " & _
                      "   from " & TrnTableName & " x " & _
                      "where Acno in " & _
                      "(select " & _
                      "  Acno " & _
                      "from " & TrnTableName & " a " & _
                      " where acno between " & pFAcno & " and " & pTAcno & " " & _
                      "  and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                      "  and (crdr " & CSVLiablity & _
                      " or " & _
                      "         (tdbatchnumber in( " & _
                      "  select tdbatchnumber from  " & TrnTableName & "  where  crdr " & CSVLiablity & " And type < 26 and status = 0 " & _
                      "    and trndate = a.trndate and a.amount = amount and isnull(authorised,0)=1 " & _
                      "and fundstrf<> 0   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                      "  and acno in (select hoaccountnumber from branchhoaccounts)) " & _
                      "   and crdr " & CSVColCrDr2 & " and branchcode <> transactioncode and  " & _
                      " acno  not in (select hoaccountnumber from branchhoaccounts)   " & _
                      " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                      "  and acno between " & pFAcno & " and " & pTAcno & _
                      "   And type < 21 and status = 0 and isnull(authorised,0)=1  And acno < 9999000000000)  ) and   " & _
                      GetIsNullForSQL() & "(status,0)=0 and type < 26 and authorised= 1 " & _
                      "   Group by acno Having Sum(Amount) >= 1000000) " & _
                      " and (x.crdr " & CSVLiablity & " " & _
                      " or  " & vbTab & "(x.tdbatchnumber in( " & _
                      "  select tdbatchnumber from  " & TrnTableName & "  where  crdr " & CSVLiablity & " " & _
                      " And type < 26 and status = 0 " & _
                      "    and trndate = x.trndate and x.amount = amount and isnull(authorised,0)=1 " & _
                      "and fundstrf<> 0   and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                      "  and acno in (select hoaccountnumber from branchhoaccounts)) " & _
                      "   and crdr " & CSVColCrDr2 & " and branchcode <> transactioncode and  " & _
                      "  acno  not in (select hoaccountnumber from branchhoaccounts)   " & _
                      " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                      "  and acno between " & pFAcno & " and " & pTAcno & _
                      "   And type < 21 and status = 0 and isnull(authorised,0)=1  And acno < 9999000000000  )  )and   " & _
                      GetIsNullForSQL() & "(x.status,0)=0 and x.type < 26 and x.authorised= 1 " & _
                      "   and x.acno between " & pFAcno & " and " & pTAcno & _
                      "  and x.actype not in (select code from accounttype where subtypeind=5) " & _
                      " and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "'  "

                End If

                ' The limit is appended to whichever select ends the string at this point, which
                ' on Oracle is the first half of the union.
                If TrnLimitAmount > 0 Then
                    strSQL += " and x.amount > " & TrnLimitAmount
                End If

                ' The Oracle union adds fund-transfer rows: crdr taken from CSVColCrDr1, fundstrf
                ' 1, branchcode different from transactioncode, actype other than 1 or 2, and a
                ' non-zero tokenid. Their accounts must also reach the 1000000 sum among such
                ' rows. BsrCode comes from the from-account's branch, not from each row's own
                ' branch.
                If DBType = DataBaseTypeEnum.Oracle Then

                    strSQL += " Union All " & _
                    "Select x.acno, " & _
                      "  'TRN' || " & _
                      "  '000001' || " & _
                      " substr((select nvl(BsrCode,' ') from Branchmaster where code = " & FBrCode & ") || rpad(' ',7,' '),1,7) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Acno as varchar2(20)))))-19 ) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(x.Auto as varchar2(20)))))-19 ) || " & _
                      " to_char(x.trndate,'DD') || " & _
                      "    to_char(x.trndate,'MM') || " & _
                      "  to_char(x.trndate,'YYYY') || " & _
                      "   'C' ||  " & _
                      "    NVL(case  when  x.crdr < 4 then 'C' end ,'D') || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(round(x.Amount,0),'.','') as varchar2(20)))))-19 ) || " & _
                      " substr(x.CurrencyCode || rpad(' ',3,' '),1,3) || " & _
                      " 'X' ||  " & _
                      "  " & _
                      "  " & _
                      "  substr(x.Particulars || rpad(' ',10,' '),1,10) as Col1 ," & _
                      " x.trndate " & _
                    " from " & TrnTableName & " x " & _
                    "where Acno in " & _
                    "(select acno " & _
                    "from " & TrnTableName & " " & _
                    "where fundstrf " & " = 1  " & _
                    " and branchcode <> transactioncode  " & _
                    " and acno between " & pFAcno & " and " & pTAcno & " and trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                    " and crdr in   " & CSVColCrDr1 & "  and   NVL(status,0)=0 and type < 26  " & _
                    " and authorised= 1  and actype not in(1,2) and NVL(tokenid,'0') <> '0'  " & _
                    " Group by acno Having Sum(Amount) >= 1000000 ) " & _
                    " and x.crdr in  " & CSVColCrDr1 & "  and   NVL(x.status,0)=0 and x.type < 26  " & _
                    " and x.authorised= 1  and x.acno between " & pFAcno & " and " & pTAcno & _
                   " and x.actype not in (select code from accounttype where subtypeind=5) " & _
                   " and x.trnDate Between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' " & _
                   " and x.fundstrf " & " = 1 " & _
                    "and x.branchcode <> x.transactioncode  " & _
                    " and x.actype not in(1,2) and NVL(x.tokenid,'0') <> '0'  "

                End If

                ' This applies the limit to the second union half on Oracle. On SQL Server it
                ' repeats the filter already added above.
                If TrnLimitAmount > 0 Then
                    strSQL += " and x.amount > " & TrnLimitAmount
                End If

                ' This closes derived table ab, orders the rows by account and date, and creates
                ' the work table named by TempTable.
                strSQL += " ) ab Order by ab.acno,ab.trnDate "
                ExecuteQuery(strSQL, True, 180)

                ' Insert passes stop here, because mode 4 reads and merges their tables itself.
                If blnInsert Then
                    Return Nothing
                End If

            End If

            ' TempTable is reset because a debit insert pass leaves it set to ARFTRNTMP, while
            ' both reads below take ARFTRN.
            TempTable = "ARFTRN"

            ' On Oracle, each line replaces the placeholder at positions 4-9 with Auto zero-padded
            ' to six, so Auto 42 gives "TRN000042" followed by Col1 from position 10. On SQL
            ' Server, each line is Auto right-aligned in six spaces, then a constant 1
            ' right-aligned in eight, then Col1 from position 10.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select substr(col1,1,3) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5) " & _
                "   || substr(col1,10,99) from " & TempTable & " Order by acno,trnDate"
            Else
                strSQL = " select  Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) +" & _
                "Right(space(8) + rtrim(ltrim(convert(char(8),1))),8) " & _
                " + substring(col1,10,284) from  " & TempTable & "  Order by acno,trnDate "
            End If

            ' The split columns are cut from Col1 by fixed positions, so they must move in step
            ' with the layout built above. Columns that have no source are returned empty. Commas
            ' in Particulars become spaces so that a comma-separated output keeps one value per
            ' column.
            If DBType = DataBaseTypeEnum.Oracle Then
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
                dtCSV = OpenDataTable(" select Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6) as csvCol2Auto, '" & mReportSrNo & "' as csvCol3RepSrNo, " & _
                    " substring(col1,10,20) as csvBsrCode, " & _
                    " substring(col1,30,20) as csvAcNo, " & _
                    "  substring(col1,50,10) as csvTrnDate, " & _
                    "  substring(col1,60,20) as csvTrnId, " & _
                    "  substring(col1,80,1) as csvTrnMode, " & _
                    "  substring(col1,81,1) as csvCrDr, " & _
                    " substring(col1,82,20) as csvAmount, " & _
                    "  substring(col1,102,3) as csvCurr, " & _
                    "  '' as csvProductType, " & _
                    " '' as csvIdentifire, " & _
                    "  '' as csvTransactionType, " & _
                    " '' as csvUnits, " & _
                    " '' as csvRate, " & _
                    "  substring(col1,164,1) as csvDesposOfFund, " & _
                    "  '' as csvInstName, " & _
                    " '' as csvInstRefNo, " & _
                    "  replace(substring(col1,230,50),',',' ') as csvCol14Parti  " & _
                " from ARFTRN Order by acno,trnDate  ", "", True)
            End If
            ' This is the returned table: one string column per row of ARFTRN, in acno and trnDate
            ' order.
            tbl = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            ' The exception is wrapped with this method's name and the module name and rethrown,
            ' so the caller gets no table.
            Throw LANVOVEXError(ex, "GetCBSTRNNew", gModuleName, True)
        Finally
            ' This cleanup runs on success and on error, and also inside each recursive call. Drop
            ' errors are ignored because the view and tmptable exist only when a multi-month range
            ' was read.
            Try
                DropView("CashTrnView", True)
                DropTableExist("tmptable", True)
            Catch ex As Exception

            End Try
        End Try

        ' Insert passes have already returned Nothing above, so only mode 1, 2, 3 or 4 calls with
        ' blnInsert False reach this return.
        Return tbl
    End Function

#End Region

End Class
