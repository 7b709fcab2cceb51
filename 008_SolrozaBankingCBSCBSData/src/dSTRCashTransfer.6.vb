' Builds fixed-width branch records and account records for a periodic report, on Oracle or on SQL
' Server, by filling a scratch table with one padded Col1 string per row and then reading that
' string back in two ways. Each method clears and recreates its scratch table (ARFBRC or ARFACC)
' through the shared TempTable member. It then returns numbered text lines and, through the ByRef
' dtCSV argument, the same rows cut into named columns. On SQL Server, GetCBSACCNEW also sums
' turnover from monthly transaction tables into temporary tables and drops them once the account
' rows hold the figures. ARFTRN must exist before GetCBSACCNEW runs.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports System.Web.HttpContext
Imports System.Web

Partial Public Class dSTRCashTransfer
    Inherits clsCommon

#Region "Generate CSV"

    ''' <summary>
    ''' Writes one fixed-width record for each branch whose Code lies between pFBr and pTBr
    ''' inclusive into ARFBRC. It returns those records as single-column lines with a line number
    ''' spliced in, and puts the same records, split into fields, in dtCSV. dtCSV is only useful to
    ''' callers that pass a variable for it.
    ''' </summary>
    Public Function GetCBSBRCNEW(ByVal pDate As Object, ByVal pFBr As Integer, ByVal pTBr As Integer, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Try
            ' GetMonYearForDate yields a "|"-separated string, read here as year first and month
            ' second. Both values are padded later, so a month of "4" becomes "04" in the record
            ' header.
            Dim mMonYear As String = GetMonYearForDate(pDate)
            Dim aMonYear As Object
            aMonYear = Split(mMonYear, "|")
            Dim mFYear As String = aMonYear(0)
            Dim mFMonth As String = aMonYear(1)

            ' The CSV queries below name ARFBRC directly while the build and line queries use
            ' TempTable, so the two must keep the same value. The table is cleared first because
            ' both the CREATE TABLE AS and the SELECT INTO forms need the name to be free.
            TempTable = "ARFBRC"
            DeleteDummyTable(TempTable)

            Dim mSQL As String

            ' On Oracle, ROWNUM numbers the rows. Each text field is padded with rpad and then cut
            ' with substr to an exact width. Because Oracle treats NULL in || as empty, a missing
            ' Name or address becomes all spaces. Col1 takes 453 characters: the header occupies
            ' 1-15, the name 16-95, the BSR code 96-102, and the email ends at 453.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " _
                     & "'BRC' ||   " _
                     & "'" & Microsoft.VisualBasic.Right("00" & mFMonth, 2) & "' ||  " _
                     & Microsoft.VisualBasic.Right("0000" & mFYear, 4) & " ||  " _
                     & "'000001' ||   substr(b.Name || rpad(' ',80,' '),1,80) ||  " _
                     & "substr(b.BSRCode || rpad(' ',7,' '),1,7) ||  " _
                     & "'xxxxxxxxxx' ||   substr(b.address1 || rpad(' ',45,' '),1,45) ||  " _
                     & "substr(b.address2 || rpad(' ',45,' '),1,45) ||  " _
                     & "substr(b.address3 || rpad(' ',45,' '),1,45) ||  " _
                     & "substr(b.city || rpad(' ',45,' '),1,45) ||  " _
                     & "substr(b.state || rpad(' ',45,' '),1,45) ||  " _
                     & "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(b.Pin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(b.Pin as varchar2(6)))))-5 ) ||  " _
                     & "substr(b.Phone1 || rpad(' ',30,' '),1,30) ||  " _
                     & "substr(b.Fax || rpad(' ',30,' '),1,30) ||  " _
                     & "substr(b.Email || rpad(' ',50,' '),1,50)  as Col1 " _
                     & " from BranchMaster B " _
                     & " Where  Code between " & pFBr & " and " & pTBr & ""
            Else 'Other Database type
                ' On SQL Server, IDENTITY numbers rows from 1. Each field is isnull-ed, padded
                ' with space() and cut with left() to a fixed width. The three address lines are
                ' joined with single spaces into one 225-character field. Col1 is 545 characters:
                ' the header takes 1-15, the literal 'R' is at 16, BSRCode is at 17-36, Name at
                ' 37-116 and the email at 496-545.
                mSQL = " select  IDENTITY(int, 1,1) AS Auto, " _
                     & "left(isnull('BRC','') + space(3),3) +   " _
                     & "Right('00' + rtrim(ltrim(convert(char(2),'" & mFMonth & "'))),2) +  " _
                     & "Right('0000' + rtrim(ltrim(convert(char(4),'" & mFYear & "'))),4) +  " _
                     & "left(isnull('000001','') + space(6),6) +   " _
                     & "'R' + left(isnull(b.BSRCode,'') + space(20),20) +    " _
                     & "left(isnull(b.Name,'') + space(80),80) +   " _
                     & "left(isnull(b.address1,'')  + space(1) +   " _
                     & "isnull(b.address2,'') + space(1) +   " _
                     & "isnull(b.address3,'') + space(225),225) +   " _
                     & "left(isnull(b.city,'') + space(50),50) +    " _
                     & "left(isnull(s.shortname,'') + space(2),2) +    " _
                     & "Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(b.Pin,'')))),10) +  " _
                     & "left(isnull('IN','') + space(2),2) +    " _
                     & "left(isnull(b.Phone1,'') + space(30),30) +    " _
                     & "left(isnull(b.Phone2,'') + space(30),30) +    " _
                     & "left(isnull(b.Fax,'') + space(30),30) +    " _
                     & "left(isnull(b.Email,'') + space(50),50)  as Col1 " _
                     & " Into " & TempTable & "  from BranchMaster B,cities c,States s " _
                     & " Where c.state = s.code and c.code = b.citycode and " _
                     & " b.Code  between " & pFBr & " and " & pTBr & "  and corebankingstatus <> 0 "

            End If

            ' ARFBRC must exist before the line query and the CSV query below can read it.
            ExecuteQuery(mSQL, True, 180)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Keeps the first nine header characters, replaces the fixed "000001" at 10-15
                ' with a six-digit zero-padded row number, and appends the rest of Col1. For Auto
                ' = 123, the padding gives " 00000123" and the last six characters, "000123", are
                ' kept.
                mSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 ) " & _
                "  || substr(col1,16,452) from " & TempTable & " "
            Else
                ' Drops the 15-character header and puts a six-character, space-padded line number
                ' in front of everything from position 16 onward. The length of 1187 is larger
                ' than the remaining 530 characters, so the whole tail is kept. For example, Auto
                ' 7 gives five spaces followed by "7".
                mSQL = "select Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) + substring(col1,16,1187) from " & TempTable
            End If

            ' The substr positions follow the Oracle Col1 layout. Because csvFiller1 reads
            ' positions 103-112, the constant filler stays a separate column.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " _
                                         & " substr(col1,4,2) as cstMonth, substr(col1,6,4) as csvYear, " _
                                         & "Auto as LineNumber, " _
                                         & " substr(col1,10,6) as csvFileCode, " _
                                         & "substr(col1,16,80) as csvBRName, " _
                                         & "substr(col1,96,7) as csvBSRCode, " _
                                         & "substr(col1,103,10) as csvFiller1, " _
                                         & "substr(col1,113,45) as csvAdd1, " _
                                         & "substr(col1,158,45) as csvAdd2, " _
                                         & "substr(col1,203,45) as csvAdd3, " _
                                         & "substr(col1,248,45) as csvCity, " _
                                         & "substr(col1,293,45) as csvState, " _
                                         & "substr(col1,338,6) as csvPin, " _
                                         & "substr(col1,344,30) as csvPhone1, " _
                                         & "substr(col1,374,30) as csvFax, " _
                                         & "substr(col1,404,50) as csvemail " _
                                         & "from ARFBRC ", "", True)
            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper() = "2" Then
                ' When the CTRCSVTYPE setting is "2", these positions follow the SQL Server Col1
                ' layout. csvBRNameRefType reads the literal 'R' at 16, csvBRNameRefNo reads
                ' BSRCode, csvState is the two-character state short name, and csvMobile reads
                ' Phone2.
                dtCSV = OpenDataTable(" select  " _
                                       & "Auto as LineNumber, " _
                                       & " substring(col1,16,1) as csvBRNameRefType, " _
                                       & "substring(col1,17,20) as csvBRNameRefNo, " _
                                       & "substring(col1,37,80) as csvBRName, " _
                                       & "substring(col1,117,225) as csvAdd, " _
                                       & "substring(col1,342,50) as csvCity, " _
                                       & "substring(col1,392,2) as csvState, " _
                                       & "substring(col1,394,10) as csvPin, " _
                                       & "substring(col1,404,2) as csvCountry, " _
                                       & "substring(col1,406,30) as csvPhone1, " _
                                       & "substring(col1,436,30) as csvMobile, " _
                                       & "substring(col1,466,30) as csvFax, " _
                                       & "substring(col1,496,50) as csvemail " _
                                       & " from ARFBRC ", "", True)
            Else
                ' Reads the same column list and positions as the CTRCSVTYPE "2" branch, so on SQL
                ' Server the setting does not change the result.
                dtCSV = OpenDataTable(" select " _
                                       & "Auto as LineNumber, " _
                                       & " substring(col1,16,1) as csvBRNameRefType, " _
                                       & "substring(col1,17,20) as csvBRNameRefNo, " _
                                       & "substring(col1,37,80) as csvBRName, " _
                                       & "substring(col1,117,225) as csvAdd, " _
                                       & "substring(col1,342,50) as csvCity, " _
                                       & "substring(col1,392,2) as csvState, " _
                                       & "substring(col1,394,10) as csvPin, " _
                                       & "substring(col1,404,2) as csvCountry, " _
                                       & "substring(col1,406,30) as csvPhone1, " _
                                       & "substring(col1,436,30) as csvMobile, " _
                                       & "substring(col1,466,30) as csvFax, " _
                                       & "substring(col1,496,50) as csvemail " _
                                       & " from ARFBRC ", "", True)
            End If

            ' Runs the line query last, while ARFBRC is still present. The scratch table is not
            ' dropped here, so it stays until the next call clears it.
            GetCBSBRCNEW = OpenDataTable(mSQL, "", True)

        Catch ex As Exception
            ' Every failure is rethrown as whatever LANVOVEXError builds from the exception,
            ' tagged with this method's name and gModuleName.
            Throw LANVOVEXError(ex, "GetCBSBRCNEW", gModuleName, True)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Writes one fixed-width account record into ARFACC for each account whose number lies between
    ''' pFAcno and pTAcno. It returns numbered lines and fills dtCSV with the split fields.
    ''' mReportSrNo is copied as a constant into every CSV row on SQL Server.
    ''' </summary>
    Public Function GetCBSACCNEW(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByVal pEndDate As Object = Nothing, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Short = 0) As DataTable
        ' This is declared at function level so that it is still in scope after the SQL Server If
        ' block, where the turnover summary table is dropped.
        Dim mTmpTrnTable2 As String
        Try
            Dim mMonYear As String = GetMonYearForDate(pDate)
            Dim aMonYear As Object

            aMonYear = Split(mMonYear, "|")
            Dim mFYear As String = aMonYear(0)
            Dim mFMonth As String = aMonYear(1)

            TempTable = "ARFACC"
            DeleteDummyTable(TempTable)

            Dim mSQL As String
            ' ARFTRN must already exist; only accounts with a row in it, each once,
            ' are reported, and turnover comes from AccountMaster.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle record is 213 characters. The header is at 1-15, BSR code at 16-22,
                ' the zero-padded 20-digit account number at 23-42, the name at 43-122, then
                ' one-letter account and holder types, DDMMYYYY opening date, a literal 'A', and
                ' four 20-digit turnovers at 134-213.
                mSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto,  " _
                     & "'RAC' ||   " _
                     & "'" & Microsoft.VisualBasic.Right("00" & mFMonth, 2) & "' ||  " _
                     & Microsoft.VisualBasic.Right("0000" & mFYear, 4) & " ||  " _
                     & "'000001' ||   substr(b.BSRCode || rpad(' ',7,' '),1,7) ||  " _
                     & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) ||  " _
                     & "substr(a.Name || rpad(' ',80,' '),1,80) ||  " _
                     & "NVL(case  " _
                     & "when  a.baseType = 2  then 'A' " _
                     & "When  a.baseType = 3  then 'B' " _
                     & "When a.baseType = 4  then 'C' end  ,'Z') ||  " _
                     & "NVL(case " _
                     & "when  co.descr Like '%Individual%' then 'A'   " _
                     & "when  co.descr like '%Legal Person/Entity Excluding%' then 'B'  " _
                     & "when  co.descr like '%Central/ State Government Owned undertaking%' then 'D'  " _
                     & "when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') ||  " _
                     & "to_char(a.OpeningDate,'DD') ||     " _
                     & "to_char(a.OpeningDate,'MM') ||     " _
                     & "to_char(a.OpeningDate,'YYYY') ||    'A' ||   " _
                     & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))))-19 ) ||  " _
                     & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))))-19 ) ||  " _
                     & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) ||  " _
                     & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) " _
                     & "as Col1 " _
                     & " from  Accounts a ,BranchMaster B , AccountMaster am ,Customer c Left Outer Join Constitution co on co.code = c.Constitution " _
                     & " where a.acno in (select acno from ARFTRN) and a.acno = am.acno " _
                     & "and NVL(a.status,0) <> 9 and NVL(a.Authorised,0)  = 0 " _
                     & "and  a.branchCode = b.code " _
                     & "and a.acno between " & pFAcno & " and " & pTAcno & " and c.Code = a.CustomerNumber "
            Else
                ' On SQL Server, turnover comes from the transaction tables, not from
                ' AccountMaster. It is only built when pDate is given.
                If Not IsNothing(pDate) Then
                    'Get turnover details from daily transactions from the start of the financial year to the date.

                    Dim StartDate As Date = CDate("01-Apr-" & IIf(CDate(pDate).Month >= 1 And CDate(pDate).Month <= 3, CDate(pDate).Year - 1, CDate(pDate).Year))
                    Dim mTrnTable As String

                    Dim mSQL3 As String
                    'Create a new temp table and append the monthly turnover to it
                    Dim mTmpTrnTable As String

                    ' The name is built from the current hour and second. For example, 14h 05s
                    ' gives "tmpTurnover145".
                    mTmpTrnTable = "tmpTurnover" & Now.Hour & Now.Second
                    DeleteDummyTable(mTmpTrnTable)
                    ' The 1=2 condition makes SELECT INTO copy only the column types of acno and
                    ' Amount, giving an empty table that the monthly inserts can append to.
                    mSQL3 = "select acno,Amount as CrTurnOver,Amount as DrTurnOver,Amount as CrCashTurnOver " _
                            & ",Amount as DrCashTurnOver into " & mTmpTrnTable & " from dailytransactions where 1=2 "
                    ExecuteQuery(mSQL3, True, 180)


                    ' The loop walks one calendar month at a time. StartDate always stays on the
                    ' 1st because it begins on 1 April and only whole months are added. Each pass
                    ' covers the 1st to the last day, for example 1 April to 30 April, until the
                    ' month start passes pEndDate.
                    Do While CDate(StartDate) <= CDate(pEndDate)

                        ' When no table name comes back for a month, that month adds nothing.
                        mTrnTable = GetTrnMonthTableName(StartDate, True)

                        If mTrnTable <> "" Then
                            ' Rows with crdr 1 to 3 count as credit turnover and rows with crdr 4
                            ' and up as debit. Only crdr 1 and 4 count as cash. Only active,
                            ' authorised rows with a type below 26 and an account number below
                            ' 9999000000000 are included. The result is one row per account per
                            ' month.
                            mSQL3 = "insert into " & mTmpTrnTable & " select d.acno, " _
                                    & "sum(case when crdr <4 then amount else 0 end)as CrTurnOver, " _
                                    & " sum(case when crdr >3 then amount else 0 end) as DrTurnOver, " _
                                    & " sum(case when crdr =1 then amount else 0 end) as CrCashTurnOver, " _
                                    & " sum(case when crdr =4 then amount else 0 end) as DrCashTurnOver " _
                                    & " from " & mTrnTable & " d " _
                                    & " where(isnull(d.status, 0) = 0" _
                                    & " And isnull(d.authorised, 0) = 1" _
                                    & " And d.type Is Not null" _
                                    & " And d.type < 26" _
                                    & " And d.acno < 9999000000000) " _
                                    & " and d.trndate " _
                                    & "between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(StartDate.AddMonths(1).AddDays(-1), False) & "' " _
                                    & " group by d.acno"
                            ExecuteQuery(mSQL3, True, 180)

                            ' Adds cash turnover for crdr 3 and crdr 6 legs. These legs are
                            ' counted only when, in the same tdbatchnumber, on the same date and
                            ' for the same amount, there is an authorised crdr 1 or 4 leg with
                            ' fundstrf set on an account listed in branchhoaccounts. The legs
                            ' themselves must not be on such an account, must have branchcode
                            ' different from transactioncode, and must have a type below 21. The
                            ' non-cash columns are zero because the first insert already counted
                            ' these legs as credit or debit.
                            mSQL3 = "insert into " & mTmpTrnTable & " select d.acno, " _
                                    & "0 as CrTurnOver, 0 as DrTurnOver,  " _
                                    & " sum(case when crdr =3 then amount else 0 end) as CrCashTurnOver,  " _
                                    & " sum(case when crdr =6 then amount else 0 end) as DrCashTurnOver  " _
                                    & " from ( " _
                                                & " select t.acno,t.trndate,t.amount,t.crdr,t.authorised,t.status,t.type from " _
                                                & " " & mTrnTable & "  t where  " _
                                                & " t.trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(StartDate.AddMonths(1).AddDays(-1), False) & "' " _
                                                & " and tdbatchnumber in( " _
                                                & " select tdbatchnumber from  " & mTrnTable & " " _
                                                & " where  crdr in(1,4) And type < 26 and status = 0  " _
                                                & " and trndate = t.trndate and t.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0 and acno in (select hoaccountnumber from branchhoaccounts)) " _
                                                & " and crdr in(3,6) and branchcode <> transactioncode and acno  not in (select hoaccountnumber from branchhoaccounts) " _
                                                & " And type < 21 and status = 0 and isnull(authorised,0)=1 " _
                                    & " )d  " _
                                    & " where(isnull(d.status, 0) = 0" _
                                    & " And isnull(d.authorised, 0) = 1" _
                                    & " And d.type Is Not null" _
                                    & " And d.type < 26  " _
                                    & " And d.acno < 9999000000000)  " _
                                    & " group by d.acno "
                            ExecuteQuery(mSQL3, True, 180)
                        End If
                        ' Moving to the next month here, outside the If, keeps the loop advancing
                        ' even when a month has no table.
                        StartDate = StartDate.AddMonths(1)
                    Loop

                    ' This table is named from the hour and second in the same way, but is read
                    ' later by the account build.
                    mTmpTrnTable2 = "tmpTurnOverFinal" & Now.Hour & Now.Second
                    DeleteDummyTable(mTmpTrnTable2)

                    ' Each account can have up to two rows per month. Summing by acno leaves one
                    ' row per account with its financial-year totals.
                    mSQL3 = "select  AcNo,CrTurnOver =  sum(CrTurnOver), DrTurnOver = sum(DrTurnOver), " _
                          & "CrCashTurnOver =  sum(CrCashTurnOver), DrCashTurnOver =  sum(DrCashTurnOver) " _
                          & "into  " & mTmpTrnTable2 & " from  " & mTmpTrnTable & " group by acno  "
                    ExecuteQuery(mSQL3, True, 180)

                    ' Only the per-month table is dropped here. The summed table is still needed
                    ' by the account build.
                    DeleteDummyTable(mTmpTrnTable)
                End If

                ' The SQL Server record is 232 characters. The header is at 1-15, then a
                ' 20-character BSR code, a right-justified 20-character account number, a
                ' two-letter account type, an 80-character name, holder type, status letter, a
                ' yyyy-mm-dd opening date at 140-149, a risk code at 150-151, four 20-character
                ' turnovers at 152-231, and a Y/N flag at 232.
                mSQL = " select Distinct IDENTITY(int, 1,1) AS Auto,  " _
                  & "left(isnull('RAC','') + space(3),3) +   " _
                  & "Right('00' + rtrim(ltrim(convert(char(2),'" & mFMonth & "'))),2) +  " _
                  & "Right('0000' + rtrim(ltrim(convert(char(4),'" & mFYear & "'))),4) +  " _
                  & "left(isnull('000001','') + space(6),6) +   " _
                  & "left(isnull(b.BSRCode,'') + space(20),20) +    " _
                  & "right(space(20) + rtrim(ltrim(convert(char(20),a.Acno))),20) +  " _
                  & "isnull(case  " _
                  & "when  a.baseType = 2  then 'BS' " _
                  & "When  a.baseType = 3  then 'BC' " _
                  & "When a.baseType = 4  then 'BR' " _
                  & "end  ,'ZZ')  +    " _
                  & "left(isnull(a.Name,'') + space(80),80) +   " _
                  & "isnull(case " _
                  & "when  co.descr Like '%Individual%' then 'A'   " _
                  & "when  co.descr like '%Legal Person/Entity Excluding%' then 'B'  " _
                  & "when  co.descr like '%Central/ State Government Owned undertaking%' then 'D'  " _
                  & "when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') +   " _
                  & "left(isnull(case  a.status " _
                  & "when  1 then 'A' " _
                  & "when 2 then 'I' " _
                  & "when 3 then 'D' " _
                  & "when 9 then 'C' " _
                  & "when 10 then 'F' " _
                  & "else 'Z' END,'') + space(1),1) +    " _
                  & "Right('0000' + rtrim(ltrim(  " _
                  & "isnull(convert(char(4),year(a.OpeningDate)),'') " _
                  & " )),4) + '-' +  " _
                  & "Right('00' + rtrim(ltrim(  " _
                  & "isnull(convert(char(2),month(a.OpeningDate)),'') " _
                  & " )),2) " _
                  & " + '-' +  " _
                  & "Right('00' + rtrim(ltrim(  " _
                  & "isnull(convert(char(2),day(a.OpeningDate)),'')  " _
                  & " ) ),2) +  " _
                  & "left(isnull(case  " _
                  & "when  am.CrCashTurnOver >= 2500000 then 'A1' " _
                  & "when  am.CrCashTurnOver >= 1000000 and am.CrCashTurnOver < 2500000   then 'A2' " _
                  & "when  am.CrCashTurnOver < 1000000  then 'A3' " _
                  & " else 'XX' END,'') + space(2),2) +    " _
                  & "Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrTurnOver,0)),0),'.','')))),20) +  " _
                  & "Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrTurnOver,0)),0),'.','')))),20) +  " _
                  & "Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrCashTurnOver,0)),0),'.','')))),20) +  " _
                  & "Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrCashTurnOver,0)),0),'.','')))),20) +  " _
                  & "case when t.acno=a.acno then  'Y' else 'N' end   as Col1 " _
                  & " Into " & TempTable & "  from " _
                  & " Accounts a left outer join " _
                  & " ARFTRN t on a.acno =t.acno " _
                  & " left outer join " & mTmpTrnTable2 & " am " _
                  & " on a.acno = am.acno" _
                  & " ,BranchMaster B , Customer c Left Outer Join Constitution co on co.code = c.Constitution " _
                  & " where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9" _
                  & " and a.Status = 10" _
                  & " and b.FreezDate Between '" & GetDateStringForSQL(CDate(pDate), False) & "' and '" & GetDateStringForSQL(CDate(pEndDate), False) & "' " _
                  & " and isnull(b.status,0) = 0)) " _
                  & " and (IsNull(a.status,0) <> 9 or (isnull(a.status,0)=9 and a.closingdate >='" & CDate(pDate).ToString(SQLDATEFORMAT(False)) & "')) " _
                  & " and Isnull(a.Authorised,0)  = 0" _
                  & " and  a.branchCode = b.code" _
                  & " and a.acno between " & pFAcno & " and " & pTAcno & "" _
                  & " and c.Code = a.CustomerNumber "
            End If

            ' The turnover summary is only read by this statement, so it can be dropped as soon as
            ' ARFACC has been built.
            ExecuteQuery(mSQL, True, 180)

            DeleteDummyTable(mTmpTrnTable2)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Keeps the first nine header characters, puts a six-digit zero-padded row number
                ' in place of "000001", and appends Col1 from position 16 onward.
                mSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 ) " & _
                "  || substr(col1,16,212) from " & TempTable & " "
            Else
                ' Each line starts with a six-character space-padded line number, followed by an
                ' eight-character field holding "1" right-justified, followed by Col1 from
                ' position 16 to the end. For example, Auto 12 gives "    12" then "       1".
                mSQL = "select  Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) +" & _
                       "Right(space(8) + rtrim(ltrim(convert(char(8),1))),8)   + " & _
                       "substring(col1,16,231) from " & TempTable
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' These positions follow the Oracle layout. csvRiskCat reads position 133, where
                ' that layout places the literal 'A', and csvOpdate is DDMMYYYY.
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " _
                                     & " subStr(col1,4,2) as cstMonth, " _
                                     & " subStr(col1,6,4) as csvYear, " _
                                     & " Auto as LineNumber, " _
                                     & " subStr(col1,10,6) as csvFileCode, " _
                                     & "subStr(col1,16,7) as csvBSRCode, " _
                                     & "subStr(col1,23,20) as csvAcNo, " _
                                     & "subStr(col1,43,80) as csvAcName, " _
                                     & "subStr(col1,123,1) as csvBasetype, " _
                                     & "subStr(col1,124,1) as csvInstitute, " _
                                     & "subStr(col1,125,8) as csvOpdate, " _
                                     & "subStr(col1,133,1) as csvRiskCat, " _
                                     & "subStr(col1,134,20) as csvCrTurnOver, " _
                                     & "subStr(col1,154,20) as csvDrTurnOver, " _
                                     & "subStr(col1,174,20) as csvCrCashTurnOver, " _
                                     & "subStr(col1,194,20) as csvDrCashTurnOver " _
                                     & "from ARFACC", "", True)
            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper() = "2" Then
                ' mReportSrNo is placed as a quoted literal, so every row carries the same
                ' csvRepSrNo, which is "0" when the caller omits it. The other positions follow
                ' the SQL Server layout, ending with the Y/N flag at 232.
                dtCSV = OpenDataTable(" select  " _
                                       & "Auto as LineNumber, " _
                                       & "'" & CStr(mReportSrNo) & "'" & " as csvRepSrNo, " _
                                       & " substring(col1,16,20) as csvBSRCode, " _
                                       & " substring(col1,36,20) as csvAcNo, " _
                                       & " substring(col1,56,2) as csvAcType,  " _
                                       & " substring(col1,58,80) as csvAcName, " _
                                       & " substring(col1,138,1) as csvAcHolderType, " _
                                       & " substring(col1,139,1) as csvAcStatus, " _
                                       & " substring(col1,140,10) as csvOpdate, " _
                                       & " substring(col1,150,2) as csvRiskCat, " _
                                       & " substring(col1,152,20) as csvCrTurnOver, " _
                                       & " substring(col1,172,20) as csvDrTurnOver, " _
                                       & "substring(col1,192,20) as csvCrCashTurnOver, " _
                                       & "substring(col1,212,20) as csvDrCashTurnOver ," _
                                       & " substring(col1,232,1) as csvNoTrnReported" _
                                       & " from ARFACC", "", True)
            Else
                ' Reads the same column list and positions as the CTRCSVTYPE "2" branch.
                dtCSV = OpenDataTable(" select  " _
                                       & "Auto as LineNumber, " _
                                       & "'" & CStr(mReportSrNo) & "'" & " as csvRepSrNo, " _
                                       & " substring(col1,16,20) as csvBSRCode, " _
                                       & " substring(col1,36,20) as csvAcNo, " _
                                       & " substring(col1,56,2) as csvAcType,  " _
                                       & " substring(col1,58,80) as csvAcName, " _
                                       & " substring(col1,138,1) as csvAcHolderType, " _
                                       & " substring(col1,139,1) as csvAcStatus, " _
                                       & " substring(col1,140,10) as csvOpdate, " _
                                       & " substring(col1,150,2) as csvRiskCat, " _
                                       & " substring(col1,152,20) as csvCrTurnOver, " _
                                       & " substring(col1,172,20) as csvDrTurnOver, " _
                                       & "substring(col1,192,20) as csvCrCashTurnOver, " _
                                       & "substring(col1,212,20) as csvDrCashTurnOver ," _
                                       & " substring(col1,232,1) as csvNoTrnReported" _
                                       & " from ARFACC", "", True)
            End If

            ' The line query runs last and leaves ARFACC in place until the next call clears it.
            GetCBSACCNEW = OpenDataTable(mSQL, "", True)

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with this method's name and gModuleName,
            ' in the same way as the branch method.
            Throw LANVOVEXError(ex, "GetCBSACCNEW", gModuleName, True)
        Finally
        End Try

    End Function

#End Region

End Class
