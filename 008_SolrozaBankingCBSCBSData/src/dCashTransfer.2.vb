' Builds fixed-width monthly report lines for bank branches and for accounts, kept in scratch
' tables named CBSBRC and CBSACC, with separate SQL text for Oracle and for the other database
' type. Each public method drops its scratch table and refills it with one auto-numbered row per
' record, where Col1 packs every field at a fixed offset. It then reads that table back twice:
' once as whole lines whose positions 10-15 are replaced by the six-digit row number, which is the
' return value, and once split into named columns, handed back through the ByRef dtCSV. GetCBSACC
' selects only accounts that have rows in CBSTRN, so that table must already exist. On the
' non-Oracle path it first sums a financial year's turnover from monthly transaction tables into
' two short-lived tables.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums

Partial Public Class dCashTransfer
    Inherits clsCommon

#Region "Declaration"
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so any raised error carries this
    ''' class's full name.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashTransfer"
#End Region

#Region "Property"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns one fixed-width line per branch whose Code lies between pFBr and pTBr inclusive;
    ''' both bounds are pasted into the SQL as numbers. Month and year come from pDate, not from
    ''' branch data. The layout is 'BRC' (1-3), month (4-5), year (6-9), file code (10-15), name
    ''' (16-95), BSR code (96-102), a ten-character filler (103-112), three addresses, city and
    ''' state of 45 each (113-337), PIN (338-343), phone (344-373), fax (374-403) and e-mail
    ''' (404-453).
    ''' </summary>
    Public Function GetCBSBRC(pDate As Object, pFBr As Integer, pTBr As Integer, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Try
            Dim strMonYear As String = GetMonYearForDate(pDate)
            ' The GetMonYearForDate result is split on "|": element 0 is used as the year and
            ' element 1 as the month.
            Dim myYear As Object = Split(strMonYear, "|")
            Dim CYer As String = myYear(0), CMon As String = myYear(1), strSQL As String
            ' The CSV queries below name CBSBRC literally, so this name and that text must change
            ' together. Dropping the table first lets the create or select-into succeed on a
            ' rerun, since both fail when the table already exists.
            TempTable = "CBSBRC"
            DeleteDummyTable(TempTable)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle creates the table with CREATE TABLE AS SELECT and numbers rows with
                ' ROWNUM. Each text field has spaces appended and is then cut with substr, so it
                ' always fills its exact width and longer values are truncated. The month is
                ' padded in VB, so "4" becomes "04". For the PIN, substr from length-5 keeps the
                ' last six characters of a zero-prefixed string, which right-aligns it in six
                ' places.
                strSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " & "'BRC' ||   '" &
                         Right("00" & CMon, 2) & "' ||  " & Right("0000" & CYer, 4) & " ||  " & "'000001' ||   substr(b.Name || rpad(' ',80,' '),1,80) ||  substr(b.BSRCode || rpad(' ',7,' '),1,7) ||  " & "'xxxxxxxxxx' ||   substr(b.address1 || rpad(' ',45,' '),1,45) ||  substr(b.address2 || rpad(' ',45,' '),1,45) ||  substr(b.address3 || rpad(' ',45,' '),1,45) ||  substr(b.city || rpad(' ',45,' '),1,45) ||  substr(b.state || rpad(' ',45,' '),1,45) ||  substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(b.Pin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(b.Pin as varchar2(6)))))-5 ) ||  " & "substr(b.Phone1 || rpad(' ',30,' '),1,30) ||  substr(b.Fax || rpad(' ',30,' '),1,30) ||  substr(b.Email || rpad(' ',50,' '),1,50)  as Col1 " & " from BranchMaster B  " & "Where  Code between " & pFBr & " and " & pTBr & ""
            Else
                ' SQL Server counterpart. SELECT INTO creates the table, and IDENTITY(int,1,1)
                ' numbers rows from 1. left(isnull(x,'') + space(n), n) yields exactly n
                ' characters and turns a null into blanks. Right('000000' + pin, 6) left-pads the
                ' PIN with zeros.
                strSQL = " select  IDENTITY(int, 1,1) AS Auto, left(isnull('BRC','') + space(3),3) + " & "  Right('00' + rtrim(ltrim(convert(char(2),'" & CMon & "'))),2) +  Right('0000' + rtrim(ltrim(convert(char(4),'" & CYer & "'))),4) +  " & "left(isnull('000001','') + space(6),6) +   left(isnull(b.Name,'') + space(80),80) +   left(isnull(b.BSRCode,'') + space(7),7) +    left(isnull('xxxxxxxxxx','') + space(10),10) + " & "  left(isnull(b.address1,'') + space(45),45) +    left(isnull(b.address2,'') + space(45),45) +    left(isnull(b.address3,'') + space(45),45) +    left(isnull(b.city,'') + space(45),45) +    left(isnull(b.state,'') + space(45),45) + " & "   Right('000000' + rtrim(ltrim(convert(char(6),isnull(b.Pin,'')))),6) +  left(isnull(b.Phone1,'') + space(30),30) + " & "   left(isnull(b.Fax,'') + space(30),30) + " & "   left(isnull(b.Email,'') + space(50),50)  as Col1 " & " Into " & TempTable & "  from BranchMaster B  " & "Where  Code between " & pFBr & " and " & pTBr & ""
            End If
            ' The scratch table must be filled before either read below.
            ExecuteQuery(strSQL, True, 180)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Rebuilds each line with positions 10-15 replaced by its row number. Auto 3
                ' becomes '000003', so the third line reads 'BRC', month, year, '000003', then the
                ' name onward from position 16.
                strSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )   || substr(col1,16,452) from " & TempTable & " "
            Else
                strSQL = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)   + substring(col1,16,452) from " & TempTable & " "
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Splits Col1 at the layout offsets and returns Auto as LineNumber. Here
                ' csvFileCode is the original constant '000001', not the row number used in the
                ' returned lines.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " &
                                       " substr(col1,4,2) as cstMonth, substr(col1,6,4) as csvYear," &
                                       " Auto as LineNumber, " &
                                       " substr(col1,10,6) as csvFileCode, substr(col1,16,80) as csvBRName," &
                                       " substr(col1,96,7) as csvBSRCode," &
                                       " substr(col1,103,10) as csvFiller1," &
                                       " substr(col1,113,45) as csvAdd1, substr(col1,158,45) as csvAdd2," &
                                       " substr(col1,203,45) as csvAdd3, substr(col1,248,45) as csvCity," &
                                       " substr(col1,293,45) as csvState, substr(col1,338,6) as csvPin," &
                                       " substr(col1,344,30) as csvPhone1, substr(col1,374,30) as csvFax," &
                                       " substr(col1,404,50) as csvemail" &
                                       " from CBSBRC ", "", True)

            Else
                ' A missing CTRCSVTYPE key becomes "" through the & "" and falls to the Else. Only
                ' the value "2" omits the csvFileCode column.
                If (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                    dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " &
                                       " substring(col1,4,2) as cstMonth, substring(col1,6,4) as csvYear," &
                                       " Auto as LineNumber, " &
                                       " substring(col1,16,80) as csvBRName," &
                                       " substring(col1,96,7) as csvBSRCode," &
                                       " substring(col1,103,10) as csvFiller1," &
                                       " substring(col1,113,45) as csvAdd1, substring(col1,158,45) as csvAdd2," &
                                       " substring(col1,203,45) as csvAdd3, substring(col1,248,45) as csvCity," &
                                       " substring(col1,293,45) as csvState, substring(col1,338,6) as csvPin," &
                                       " substring(col1,344,30) as csvPhone1, substring(col1,374,30) as csvFax," &
                                       " substring(col1,404,50) as csvemail" &
                                       " from CBSBRC ", "", True)
                Else
                    dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " &
                                       " substring(col1,4,2) as cstMonth, substring(col1,6,4) as csvYear," &
                                       " Auto as LineNumber, " &
                                       " substring(col1,10,6) as csvFileCode, substring(col1,16,80) as csvBRName," &
                                       " substring(col1,96,7) as csvBSRCode," &
                                       " substring(col1,103,10) as csvFiller1," &
                                       " substring(col1,113,45) as csvAdd1, substring(col1,158,45) as csvAdd2," &
                                       " substring(col1,203,45) as csvAdd3, substring(col1,248,45) as csvCity," &
                                       " substring(col1,293,45) as csvState, substring(col1,338,6) as csvPin," &
                                       " substring(col1,344,30) as csvPhone1, substring(col1,374,30) as csvFax," &
                                       " substring(col1,404,50) as csvemail" &
                                       " from CBSBRC ", "", True)
                End If
            End If
            ' The result is the single column of rebuilt lines from the strSQL chosen above; dtCSV
            ' has already been assigned by this point.
            GetCBSBRC = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            ' Any failure, including one from the database, is rethrown through LANVOVEXError with the
            ' method and module names.
            Throw LANVOVEXError(ex, "GetCBSBRC", gModuleName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns one fixed-width line per account in CBSTRN whose number is between pFAcno and
    ''' pTAcno. The layout is 'RAC' (1-3), month (4-5), year (6-9), file code (10-15), BSR code
    ''' (16-22), account number zero-padded to 20 (23-42), name (43-122), base type letter (123),
    ''' constitution or category letter (124), opening date as DDMMYYYY (125-132), a constant 'A'
    ''' (133), then four 20-digit amounts: credit, debit, cash credit and cash debit turnover
    ''' (134-213).
    ''' </summary>
    Public Function GetCBSACC(pDate As Object, pFAcno As Double, pTAcno As Double, Optional ByVal pEndDate As Object = Nothing, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        ' Holds the name of the summed turnover table. It is assigned only on the non-Oracle path
        ' when pDate is given, and is joined in and then dropped further down.
        Dim TTable1 As String
        Try
            Dim strMonYear As String = GetMonYearForDate(pDate)
            Dim myYear As Object = Split(strMonYear, "|")
            Dim CYer As String = myYear(0), CMon As String = myYear(1), strSQL As String
            Dim sFDate As DateTime
            Dim TTable As String

            TempTable = "CBSACC"
            DeleteDummyTable(TempTable)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle path takes turnover straight from AccountMaster columns instead of
                ' summing transactions, and keeps only accounts whose status is not 9. Base type
                ' 2, 3 or 4 becomes A, B or C, and anything else becomes Z. The 'Owned
                ' undertaking' pattern is tested before the wider 'Central/ State Government'
                ' pattern because the wider one also matches those descriptions; swapping them
                ' would turn every D into C. Turnovers are rounded to whole units and
                ' right-aligned in 20 zero-padded characters.
                strSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " &
                         " 'RAC' ||   '" & Right("00" & CMon, 2) & "' ||  " & Right("0000" & CYer, 4) &
                         " ||  '000001' ||  " &
                         " substr(b.BSRCode || rpad(' ',7,' '),1,7) || " &
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " &
                         " substr(a.Name || rpad(' ',80,' '),1,80) || " &
                         " NVL(case  when  a.baseType = 2  then 'A' When  a.baseType = 3  then 'B' When a.baseType = 4  then 'C' end  ,'Z') || " &
                         " NVL(case when  co.descr Like '%Individual%' then 'A' " &
                         "  when  co.descr like '%Legal Person/Entity Excluding%' then 'B' " &
                         " when  co.descr like '%Central/ State Government Owned undertaking%' then 'D' " &
                         " when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') || " &
                         " to_char(a.OpeningDate,'DD') ||    " &
                         " to_char(a.OpeningDate,'MM') ||    " &
                         " to_char(a.OpeningDate,'YYYY') ||   " &
                         " 'A' ||  " &
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))))-19 ) || " &
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))))-19 ) || " &
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) || " &
                         " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) as Col1 " &
                         " from  Accounts a ,BranchMaster B , AccountMaster am ,Customer c Left Outer Join Constitution co on co.code = c.Constitution " &
                         " where a.acno in (select acno from CBSTRN) and a.acno = am.acno and NVL(a.status,0) <> 9 " &
                         "and NVL(a.Authorised,0)  = 0 and  a.branchCode = b.code and a.acno between " & pFAcno & " and " & pTAcno & " and c.Code = a.CustomerNumber "
            Else
                If Not IsNothing(pDate) Then
                    ' Finds the start of the financial year that contains pDate, treating January
                    ' to March as part of the year that began the previous April. A date in
                    ' February of year Y gives 01-Apr of Y-1, while a date in May of Y gives
                    ' 01-Apr of Y. The string is converted implicitly to DateTime.
                    sFDate = "01-Apr-" & IIf(CDate(pDate).Month >= 1 And CDate(pDate).Month <= 3, CDate(pDate).Year - 1, CDate(pDate).Year)

                    ' The name is built from the current hour and second, so hour 14 and second 5
                    ' give "tmpTurnover145". Any leftover table with that name is dropped first.
                    TTable = "tmpTurnover" & Now.Hour & Now.Second
                    DeleteDummyTable(TTable)   '' Dummy table 1

                    ' The where 1=2 clause copies the acno and Amount column types into an empty
                    ' table, so all four turnover columns take Amount's type.
                    strSQL = "select acno,Amount as CrTurnOver,Amount as DrTurnOver,Amount as CrCashTurnOver ,Amount as DrCashTurnOver into " & TTable & " from dailytransactions where 1=2 "
                    ExecuteQuery(strSQL, True, 180)

                    ' Steps one month at a time from the April start up to pEndDate. If pEndDate
                    ' is earlier than sFDate, no month is read and the final table is empty. Every
                    ' turnover then prints as zeros through the IsNull in the line query.
                    While sFDate <= CDate(pEndDate)
                        ' A month for which no table name comes back is skipped.
                        Dim MonTable As String = GetTrnMonthTableName(sFDate, True)

                        If MonTable <> "" Then
                            ' Sums each account's month. crdr 1-3 count as credits and 4 and above
                            ' as debits; crdr 1 alone is cash credit and crdr 4 alone is cash
                            ' debit. Only rows with status 0, authorised 1, a type below 26 and an
                            ' account number below 9999000000000 are counted. The month end is
                            ' sFDate.AddMonths(1).AddDays(-1), for example 01-Apr to 30-Apr.
                            strSQL = "insert into " & TTable & " select d.acno, sum(case when crdr <4 then amount else 0 end)as CrTurnOver, " &
                                 " sum(case when crdr >3 then amount else 0 end) as DrTurnOver, " &
                                 " sum(case when crdr =1 then amount else 0 end) as CrCashTurnOver, " &
                                 " sum(case when crdr =4 then amount else 0 end) as DrCashTurnOver " &
                                 " from " & MonTable & " d  where(isnull(d.status, 0) = 0 And isnull(d.authorised, 0) = 1 And d.type Is Not null And d.type < 26" &
                                 " And d.acno < 9999000000000)  and d.trndate between '" & GetDateStringForSQL(sFDate, False) &
                        "' and '" & GetDateStringForSQL(sFDate.AddMonths(1).AddDays(-1), False) & "'  group by d.acno"
                            ExecuteQuery(strSQL, True, 180)
                            '---------------For transfer ------------------------------------------------------------
                            strSQL = "insert into " & TTable & " select d.acno, 0 as CrTurnOver, 0 as DrTurnOver,  " &
                             " sum(case when crdr =3 then amount else 0 end) as CrCashTurnOver,  " &
                             " sum(case when crdr =6 then amount else 0 end) as DrCashTurnOver  " &
                             " from ( " &
                             " select t.acno,t.trndate,t.amount,t.crdr,t.authorised,t.status,t.type from  " & MonTable &
                             "  t where  " &
                             " t.trndate between '" & GetDateStringForSQL(sFDate, False) &
                             "' and '" & GetDateStringForSQL(sFDate.AddMonths(1).AddDays(-1), False) & "' " &
                             " and tdbatchnumber in( " &
                             " select tdbatchnumber from  " & MonTable & " " &
                             " where  crdr in(1,4) And type < 26 and status = 0  " &
                             " and trndate = t.trndate and t.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0 and acno in (select hoaccountnumber from branchhoaccounts)) " &
                             " and crdr in(3,6) and branchcode <> transactioncode and acno  not in (select hoaccountnumber from branchhoaccounts) " &
                             " And type < 21 and status = 0 and isnull(authorised,0)=1  )d  " &
                             " where(isnull(d.status, 0) = 0 And isnull(d.authorised, 0) = 1 And d.type Is Not null And d.type < 26  " &
                             " And d.acno < 9999000000000)   group by d.acno "

                            ' Adds transfer entries for the same month. These are crdr 3 or 6
                            ' rows, off head-office accounts, where branchcode differs from
                            ' transactioncode. They count as cash credit or cash debit when their
                            ' tdbatchnumber also holds an authorised crdr 1 or 4 row on a
                            ' branchhoaccounts account with the same date and amount and a nonzero
                            ' fundstrf. Their ordinary turnover is 0, so only the cash columns
                            ' grow.
                            ExecuteQuery(strSQL, True, 180)

                        End If

                        ' sFDate starts on the 1st, so adding a month keeps every pass aligned to
                        ' a month start.
                        sFDate = sFDate.AddMonths(1)

                    End While

                    ' Built the same way as TTable, so the two names can differ if the clock has
                    ' moved on in between.
                    TTable1 = "tmpTurnOverFinal" & Now.Hour & Now.Second    '' Dummy table 2
                    DeleteDummyTable(TTable1)


                    ' Collapses the ordinary and transfer rows of every month into one row per
                    ' account with four totals. For example, two months with credits of 100 and 50
                    ' give a CrTurnOver of 150.
                    strSQL = "select  AcNo,CrTurnOver =  sum(CrTurnOver), " &
                             "DrTurnOver = sum(DrTurnOver), CrCashTurnOver =  " &
                             "sum(CrCashTurnOver), DrCashTurnOver =  sum(DrCashTurnOver) " &
                             "into  " & TTable1 & " from  " & TTable & " group by acno  "
                    ExecuteQuery(strSQL, True, 180)

                    ' The per-month table is no longer needed once its rows are summed.
                    DeleteDummyTable(TTable)     ''delete temp tbl

                End If

                ' When getBankNature() returns 20, the second classification letter comes from
                ' category.CatType, with null giving Z. Otherwise it comes from the Constitution
                ' description patterns. The two statements differ only in that letter and its
                ' join.
                If getBankNature() = 20 Then
                    ' Accounts must appear in CBSTRN, fall within the range and have an authorised
                    ' flag of 0. They must also either not have status 9 or have closed on or
                    ' after pDate. The left join keeps accounts with no turnover row, and their
                    ' amounts become 0, printed as twenty zeros. A turnover of 1234.6 rounds to
                    ' 1235 and prints as sixteen zeros followed by 1235.
                    strSQL = " select Distinct IDENTITY(int, 1,1) AS Auto,  " &
                                   "left(isnull('RAC','') + space(3),3) +   " &
                                   "Right('00' + rtrim(ltrim(convert(char(2),'" & CMon & "'))),2) +  " &
                                   "Right('0000' + rtrim(ltrim(convert(char(4),'" & CYer & "'))),4) +  " &
                                   "left(isnull('000001','') + space(6),6) +   " &
                                   "left(isnull(b.BSRCode,'') + space(7),7) +    " &
                                   "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.Acno))),20) +  " &
                                   "left(isnull(a.Name,'') + space(80),80) +   " &
                                   "isnull(case  when  a.baseType = 2  then 'A' When  a.baseType = 3  then 'B' When a.baseType = 4  then " &
                                   "'C' end  ,'Z')  +    " &
                                   "isnull(co.CatType,'Z') +   " &
                                   "Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(a.OpeningDate)),'')   ) ),2) +  " &
                                   "Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(a.OpeningDate)),'')  )),2) +  " &
                                   "Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(a.OpeningDate)),'')  )),4) +  " &
                                   "left(isnull('A','') + space(1),1) +    " &
                                   "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrTurnOver,0)),0),'.','')))),20) +  " &
                                   "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrTurnOver,0)),0),'.','')))),20) + " &
                                   " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrCashTurnOver,0)),0),'.','')))),20) + " &
                                   " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrCashTurnOver,0)),0),'.','')))),20) as Col1  Into " & TempTable & " " &
                                   " from  CBSTRN t, Accounts a left outer join " & TTable1 & " am  on a.acno = am.acno ,BranchMaster B , " &
                                   " Customer c Left Outer Join category co on co.code = c.category " &
                                   " where t.acno = a.acno and (IsNull(a.status,0) <> 9 or (isnull(a.status,0)=9 and a.closingdate >='" & CDate(pDate).ToString(SQLDATEFORMAT(False)) & "'))  and Isnull(a.Authorised,0)  = 0 and " &
                                   " a.branchCode = b.code and a.acno between " & pFAcno & " and " & pTAcno &
                                   " and c.Code = a.CustomerNumber "
                Else
                    ' The constitution letter uses the same ordered pattern tests as the Oracle
                    ' statement.
                    strSQL = " select Distinct IDENTITY(int, 1,1) AS Auto,  " &
                               "left(isnull('RAC','') + space(3),3) +   " &
                               "Right('00' + rtrim(ltrim(convert(char(2),'" & CMon & "'))),2) +  " &
                               "Right('0000' + rtrim(ltrim(convert(char(4),'" & CYer & "'))),4) +  " &
                               "left(isnull('000001','') + space(6),6) +   " &
                               "left(isnull(b.BSRCode,'') + space(7),7) +    " &
                               "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.Acno))),20) +  " &
                               "left(isnull(a.Name,'') + space(80),80) +   " &
                               "isnull(case  when  a.baseType = 2  then 'A' When  a.baseType = 3  then 'B' When a.baseType = 4  then " &
                               "'C' end  ,'Z')  +    " &
                               "isnull(case when  co.descr Like '%Individual%' then 'A' " &
                               "  when  co.descr like '%Legal Person/Entity Excluding%' then 'B' " &
                               " when  co.descr like '%Central/ State Government Owned undertaking%' then 'D' " &
                               " when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') +   " &
                               "Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(a.OpeningDate)),'')   ) ),2) +  " &
                               "Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(a.OpeningDate)),'')  )),2) +  " &
                               "Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(a.OpeningDate)),'')  )),4) +  " &
                               "left(isnull('A','') + space(1),1) +    " &
                               "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrTurnOver,0)),0),'.','')))),20) +  " &
                               "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrTurnOver,0)),0),'.','')))),20) + " &
                               " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrCashTurnOver,0)),0),'.','')))),20) + " &
                               " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrCashTurnOver,0)),0),'.','')))),20) as Col1  Into " & TempTable & " " &
                               " from  CBSTRN t, Accounts a left outer join " & TTable1 & " am  on a.acno = am.acno ,BranchMaster B , " &
                               " Customer c Left Outer Join Constitution co on co.code = c.Constitution " &
                               " where t.acno = a.acno and (IsNull(a.status,0) <> 9 or (isnull(a.status,0)=9 and a.closingdate >='" & CDate(pDate).ToString(SQLDATEFORMAT(False)) & "'))  and Isnull(a.Authorised,0)  = 0 and " &
                               " a.branchCode = b.code and a.acno between " & pFAcno & " and " & pTAcno &
                               " and c.Code = a.CustomerNumber "
                End If

            End If

            ' Creates CBSACC from whichever statement was built above.
            ExecuteQuery(strSQL, True, 180)

            ' Drops the summed turnover table now that its values have been copied into CBSACC.
            DeleteDummyTable(TTable1)     ''delete temp tbl

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' As for branches, positions 10-15 are replaced by the row number: 9 leading
                ' characters plus 6 plus the 198 from position 16 give the full 213-character
                ' line.
                strSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )   || substr(col1,16,212) from " & TempTable & " "
            Else
                strSQL = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)   + substring(col1,16,212) from " & TempTable & " "
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' CSV columns follow the account layout. csvInstitute is the constitution or
                ' category letter, and csvRiskCat is the constant 'A'. The table is read by the
                ' literal name cbsacc.
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " &
                                      " subStr(col1,4,2) as cstMonth, " &
                                      " subStr(col1,6,4) as csvYear, " &
                                      " Auto as LineNumber, " &
                                      " subStr(col1,10,6) as csvFileCode, subStr(col1,16,7) as csvBSRCode, subStr(col1,23,20) as csvAcNo," &
                                      " subStr(col1,43,80) as csvAcName," &
                                      " subStr(col1,123,1) as csvBasetype, subStr(col1,124,1) as csvInstitute, subStr(col1,125,8) as csvOpdate," &
                                      " subStr(col1,133,1) as csvRiskCat," &
                                      " subStr(col1,134,20) as csvCrTurnOver, subStr(col1,154,20) as csvDrTurnOver," &
                                      " subStr(col1,174,20) as csvCrCashTurnOver, subStr(col1,194,20) as csvDrCashTurnOver from cbsacc", "", True)

            Else
                ' Same switch as for branches: only "2" omits csvFileCode.
                If (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                    dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " &
                                          " substring(col1,4,2) as cstMonth, " &
                                          " substring(col1,6,4) as csvYear, " &
                                          " Auto as LineNumber, " &
                                          " substring(col1,16,7) as csvBSRCode, substring(col1,23,20) as csvAcNo," &
                                          " substring(col1,43,80) as csvAcName," &
                                          " substring(col1,123,1) as csvBasetype, substring(col1,124,1) as csvInstitute, " &
                                          " substring(col1,125,8) as csvOpdate," &
                                          " substring(col1,133,1) as csvRiskCat," &
                                          " substring(col1,134,20) as csvCrTurnOver, substring(col1,154,20) as csvDrTurnOver," &
                                          " substring(col1,174,20) as csvCrCashTurnOver, substring(col1,194,20) as csvDrCashTurnOver from cbsacc", "", True)
                Else
                    dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " &
                                          " substring(col1,4,2) as cstMonth, " &
                                          " substring(col1,6,4) as csvYear, " &
                                          " Auto as LineNumber, " &
                                          " substring(col1,10,6) as csvFileCode, substring(col1,16,7) as csvBSRCode, substring(col1,23,20) as csvAcNo," &
                                          " substring(col1,43,80) as csvAcName," &
                                          " substring(col1,123,1) as csvBasetype, substring(col1,124,1) as csvInstitute, " &
                                          " substring(col1,125,8) as csvOpdate," &
                                          " substring(col1,133,1) as csvRiskCat," &
                                          " substring(col1,134,20) as csvCrTurnOver, substring(col1,154,20) as csvDrTurnOver," &
                                          " substring(col1,174,20) as csvCrCashTurnOver, substring(col1,194,20) as csvDrCashTurnOver from cbsacc", "", True)

                End If
            End If
            ' Returns the rebuilt account lines, with dtCSV already filled.
            GetCBSACC = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSACC", gModuleName, True)
        Finally

        End Try
    End Function
#End Region

End Class
