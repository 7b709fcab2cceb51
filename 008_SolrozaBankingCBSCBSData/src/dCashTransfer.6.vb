' Builds fixed-width monthly report records for branches (type "BRC") and accounts (type "RAC") on
' either Oracle or the other supported database, whose queries use T-SQL syntax such as IDENTITY,
' isnull and SELECT INTO. Each function drops and rebuilds a work table (ARFBRC or ARFACC) with an
' Auto row number and one concatenated string column Col1. It then fills the ByRef dtCSV by
' cutting Col1 back into named fields at fixed offsets, and returns a query that puts the row
' number at the front of each record. Both functions set the shared TempTable field and read
' DBType. The offsets in the slicing queries must match the build query of the same branch.
' GetCBSACCNEW only reports accounts listed in a table named ARFTRN, so that table has to be
' filled before it is called.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Partial Public Class dCashTransfer
    Inherits clsCommon

#Region "Constants"
    '=========================================================
#End Region

    ''' <summary>
    ''' Returns one fixed-width record per branch whose code lies in the inclusive range pFBr to
    ''' pTBr, and fills dtCSV with the same records split into fields.
    ''' </summary>
    Public Function GetCBSBRCNEW(ByVal pDate As Object, ByVal pFBr As Integer, ByVal pTBr As Integer, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Try
            Dim pMonYear As String
            ' The string is split on "|", and element 0 is used as the year and element 1 as the
            ' month, so both later go into the record header.
            pMonYear = GetMonYearForDate(pDate)
            Dim strSplit As Object
            strSplit = Split(pMonYear, "|")
            Dim pYear, pMonth, pSQL As String
            pYear = strSplit(0)
            pMonth = strSplit(1)
            '***** Delete Temp File 
            TempTable = "ARFBRC"
            ' CREATE TABLE ... AS and SELECT INTO both fail if the table already exists, so any
            ' leftover ARFBRC from an earlier run is dropped first.
            DeleteDummyTable(TempTable)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle layout, by 1-based position: 'BRC' at 1, month at 4, year at 6, '000001'
                ' at 10, name 80 at 16, BSRCode 7 at 96, ten 'x' at 103, three addresses 45 each
                ' at 113/158/203, city 45 at 248, state 45 at 293, pin 6 at 338, phone 30 at 344,
                ' fax 30 at 374, email 50 at 404. Each text field is padded with spaces and cut to
                ' its width. Pin is zero-padded from the left and keeps its last 6 characters:
                ' 56001 becomes ' 0000056001', and taking from position 6 gives '056001'.
                pSQL = " Create Table " & TempTable & _
                    " as select cast(Rownum as Number(10)) AS Auto, 'BRC' ||   " & _
                    "'" & Right("00" & pMonth, 2) & "' ||  " & _
                    Right("0000" & pYear, 4) & " ||  '000001' || " & _
                    "  substr(b.Name || rpad(' ',80,' '),1,80) || " & _
                    " substr(b.BSRCode || rpad(' ',7,' '),1,7) || " & _
                    " 'xxxxxxxxxx' ||  " & _
                    " substr(b.address1 || rpad(' ',45,' '),1,45) || " & _
                    " substr(b.address2 || rpad(' ',45,' '),1,45) || " & _
                    " substr(b.address3 || rpad(' ',45,' '),1,45) || " & _
                    " substr(b.city || rpad(' ',45,' '),1,45) || " & _
                    " substr(b.state || rpad(' ',45,' '),1,45) || " & _
                    " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(b.Pin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(b.Pin as varchar2(6)))))-5 ) || " & _
                    " substr(b.Phone1 || rpad(' ',30,' '),1,30) || " & _
                    " substr(b.Fax || rpad(' ',30,' '),1,30) || " & _
                    " substr(b.Email || rpad(' ',50,' '),1,50)  as Col1 " & _
                    " from BranchMaster B  Where " & _
                    " Code between " & pFBr & " and " & pTBr & ""
            Else
                ' T-SQL layout: the 15-character header, then 'S' at 16, BSRCode 20 at 17, name 80
                ' at 37, the three address lines joined by single spaces in 225 at 117, city 50 at
                ' 342, state short name 2 at 392, pin right-aligned with zeros in 10 at 394, 'IN'
                ' at 404, then Phone1, Phone2 and Fax 30 each at 406/436/466, and email 50 at 496.
                ' The inner joins to cities and States plus the corebankingstatus test drop
                ' branches with no matching city or state and branches whose status is 0.
                pSQL = " select  IDENTITY(int, 1,1) AS Auto, " & _
                    "left(isnull('BRC','') + space(3),3) +  " & _
                    " Right('00' + rtrim(ltrim(convert(char(2),'" & pMonth & "'))),2) + " & _
                    " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " & _
                    " left(isnull('000001','') + space(6),6) +  " & _
                    " 'S' + left(isnull(b.BSRCode,'') + space(20),20) +   " & _
                    " left(isnull(b.Name,'') + space(80),80) +  " & _
                    " left(isnull(b.address1,'')  + space(1) + " & _
                    "  isnull(b.address2,'') + space(1) +  " & _
                    " isnull(b.address3,'')" & _
                    " + space(225),225) +  " & _
                    " left(isnull(b.city,'') + space(50),50) +  " & _
                    "  left(isnull(s.shortname,'') + space(2),2) +   " & _
                    " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(b.Pin,'')))),10) + " & _
                    " left(isnull('IN','') + space(2),2) +   " & _
                    " left(isnull(b.Phone1,'') + space(30),30) +   " & _
                    " left(isnull(b.Phone2,'') + space(30),30) +   " & _
                    " left(isnull(b.Fax,'') + space(30),30) +   " & _
                    " left(isnull(b.Email,'') + space(50),50)  as Col1  " & _
                    " Into " & TempTable & _
                    "  from BranchMaster B,cities c,States s  Where c.state = s.code and c.code = b.citycode and  " & _
                    " b.Code  " & _
                    " between " & pFBr & " and " & pTBr & "  and corebankingstatus <> 0 "
            End If
            ' Creates and fills the work table; every query below reads from it, so it must run
            ' first.
            Call ExecuteQuery(pSQL, True, 180)


            '******************** From File create CSV Format
            ' Generate CSV file for Month
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Keeps the first 9 characters (type, month, year) and replaces the '000001'
                ' placeholder with Auto zero-padded to 6 using the same trick as the pin. For
                ' example, Auto 12 becomes '000012'. The remainder of Col1 follows from position
                ' 16.
                pSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )   || substr(col1,16,452) from " & TempTable & " "
            Else
                ' Unlike the Oracle form, this drops the whole 15-character header and starts the
                ' record with Auto right-aligned in 6 characters padded with spaces (12 becomes '
                ' 12'), followed by Col1 from position 16.
                pSQL = "select Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) + substring(col1,16,1187) from " & TempTable
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Offsets follow the Oracle build layout; csvFiller1 holds the ten 'x' characters,
                ' and LineNumber is the Auto row number rather than a slice of Col1.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " & _
                    " substr(col1,4,2) as cstMonth," & _
                    " substr(col1,6,4) as csvYear," & _
                    " Auto as LineNumber, " & _
                    " substr(col1,10,6) as csvFileCode," & _
                    " substr(col1,16,80) as csvBRName," & _
                    " substr(col1,96,7) as csvBSRCode," & _
                    " substr(col1,103,10) as csvFiller1," & _
                    " substr(col1,113,45) as csvAdd1," & _
                    " substr(col1,158,45) as csvAdd2," & _
                    " substr(col1,203,45) as csvAdd3," & _
                    " substr(col1,248,45) as csvCity," & _
                    " substr(col1,293,45) as csvState," & _
                    " substr(col1,338,6) as csvPin," & _
                    " substr(col1,344,30) as csvPhone1," & _
                    " substr(col1,374,30) as csvFax," & _
                    " substr(col1,404,50) as csvemail from ARFBRC ", "", True)
            ElseIf (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                ' Chosen when the CTRCSVTYPE app setting is "2". Concatenating with "" turns a
                ' missing setting into an empty string so ToUpper does not fail. This layout is
                ' the default one without csvFileCode, and csvMobile takes the Phone2 slice.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                    " substring(col1,4,2) as cstMonth ,  " & _
                    " substring(col1,6,4) as csvYear," & _
                    " Auto as LineNumber, " & _
                    " substring(col1,16,1) as csvBRNameRefType," & _
                    " substring(col1,17,20) as csvBRNameRefNo," & _
                    " substring(col1,37,80) as csvBRName," & _
                    " substring(col1,117,225) as csvAdd," & _
                    " substring(col1,342,50) as csvCity," & _
                    " substring(col1,392,2) as csvState," & _
                    " substring(col1,394,10) as csvPin," & _
                    " substring(col1,404,2) as csvCountry," & _
                    " substring(col1,406,30) as csvPhone1," & _
                    " substring(col1,436,30) as csvMobile," & _
                    " substring(col1,466,30) as csvFax," & _
                    " substring(col1,496,50) as csvemail  from ARFBRC ", "", True)
            Else
                ' Default T-SQL slicing; csvFileCode is positions 10 to 15, which the build query
                ' always fills with '000001'.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                    " substring(col1,4,2) as cstMonth ,  " & _
                    " substring(col1,6,4) as csvYear," & _
                    " Auto as LineNumber, " & _
                    " substring(col1,10,6) as csvFileCode," & _
                    " substring(col1,16,1) as csvBRNameRefType," & _
                    " substring(col1,17,20) as csvBRNameRefNo," & _
                    " substring(col1,37,80) as csvBRName," & _
                    " substring(col1,117,225) as csvAdd," & _
                    " substring(col1,342,50) as csvCity," & _
                    " substring(col1,392,2) as csvState," & _
                    " substring(col1,394,10) as csvPin," & _
                    " substring(col1,404,2) as csvCountry," & _
                    " substring(col1,406,30) as csvPhone1," & _
                    " substring(col1,436,30) as csvMobile," & _
                    " substring(col1,466,30) as csvFax," & _
                    " substring(col1,496,50) as csvemail  from ARFBRC ", "", True)
            End If

            '*************************************************************

            Return OpenDataTable(pSQL, "", True)
        Catch ex As Exception
            ' Rethrows any failure wrapped with this method's name; dtCSV may or may not have been
            ' assigned by then.
            Throw LANVOVEXError(ex, "GetCBSBRCNEW", gModuleName, True)
        End Try
    End Function
    'Complete ARF Account in NEW_CSV_FORMAT_ARF
    Public Function GetCBSACCNEW(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByVal pEndDate As Object = Nothing, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Short = 0) As DataTable
        ' GetCBSACCNEW returns one record per account that is in ARFTRN with an account number
        ' from pFAcno to pTAcno inclusive, and fills dtCSV with the fields. On Oracle the four
        ' turnover figures come from AccountMaster. Otherwise they are summed from the monthly
        ' transaction tables, from the start of pDate's financial year through pEndDate.
        Dim tmpTableTrnFinal As String
        Try
            Dim pMonYear As String
            pMonYear = GetMonYearForDate(pDate)
            Dim strSplit As Object
            Dim dtpFinYear As Date
            Dim dtpFinMonth As String
            strSplit = Split(pMonYear, "|")
            Dim pYear, pMonth, pSQL, tmpTableTrn As String
            pYear = strSplit(0)
            pMonth = strSplit(1)
            '***** Delete Temp File 
            TempTable = "ARFACC"
            ' Drops any earlier ARFACC so the create below does not clash with an existing table.
            DeleteDummyTable(TempTable)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle layout: the 15-character header, BSRCode 7 at 16, account number
                ' zero-padded to 20 at 23, name 80 at 43, base-type letter at 123, holder letter
                ' at 124, opening date DDMMYYYY at 125, a fixed 'A' at 133, then four turnovers
                ' each rounded to whole units and zero-padded to 20 at 134/154/174/194. The 'Owned
                ' undertaking' pattern is tested before the plain 'Central/ State Government'
                ' pattern because the plain pattern also matches it. Only accounts whose status is
                ' not 9 and whose Authorised flag is 0 are included.
                pSQL = " Create Table " & TempTable & _
                    " as select cast(Rownum as Number(10)) AS Auto, " & _
                      " 'RAC' ||   '" & Right("00" & pMonth, 2) & "' ||  " & Right("0000" & pYear, 4) & " ||  '000001' ||  " & _
                      " substr(b.BSRCode || rpad(' ',7,' '),1,7) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " & _
                      " substr(a.Name || rpad(' ',80,' '),1,80) || " & _
                      " NVL(case  when  a.baseType = 2  then 'A' When  a.baseType = 3  then 'B' When a.baseType = 4  then 'C' end  ,'Z') || " & _
                      " NVL(case when  co.descr Like '%Individual%' then 'A' " & _
                      "  when  co.descr like '%Legal Person/Entity Excluding%' then 'B' " & _
                      " when  co.descr like '%Central/ State Government Owned undertaking%' then 'D' " & _
                      " when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') || " & _
                      " to_char(a.OpeningDate,'DD') ||  " & _
                      "   to_char(a.OpeningDate,'MM') ||  " & _
                      "   to_char(a.OpeningDate,'YYYY') || " & _
                      "   'A' || " & _
                      "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))))-19 ) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))))-19 ) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) || " & _
                      " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) " & _
                      "as Col1  " & _
                      "from  Accounts a ,BranchMaster B , AccountMaster am ,Customer c Left Outer Join Constitution co on co.code = c.Constitution  " & _
                      "where a.acno in (select acno from ARFTRN) and a.acno = am.acno and NVL(a.status,0) <> 9" & _
                      " and NVL(a.Authorised,0)  = 0 and " & _
                      " a.branchCode = b.code and" & _
                      " a.acno between " & pFAcno & " and " & pTAcno & _
                      " and c.Code = a.CustomerNumber "
            Else
                'Month turn over from income statement 
                If Not IsNothing(pDate) Then
                    ' Start of the financial year: for a pDate in January to March it is 1 April
                    ' of the previous year, otherwise 1 April of pDate's year. A February date
                    ' therefore starts the scan ten months earlier.
                    dtpFinYear = CDate("01-Apr-" & IIf(CDate(pDate).Month >= 1 And CDate(pDate).Month <= 3, CDate(pDate).Year - 1, CDate(pDate).Year))
                    ' The working table name is built from the current hour and second.
                    tmpTableTrn = "tmpTurnover" & Now.Hour & Now.Second
                    DeleteDummyTable(tmpTableTrn)
                    ' The false WHERE clause creates an empty table whose four turnover columns
                    ' take the type of dailytransactions.Amount, ready for the monthly inserts.
                    pSQL = "select acno,Amount as CrTurnOver,Amount as DrTurnOver,Amount as CrCashTurnOver ,Amount as DrCashTurnOver into " & tmpTableTrn & " from dailytransactions where 1=2 "
                    Call ExecuteQuery(pSQL, True, 180)
                    ' Walks forward one month at a time. If pEndDate is Nothing, CDate gives the
                    ' minimum date, the body never runs and the table stays empty.
                    Do While dtpFinYear <= CDate(pEndDate)
                        ' Resolves the transaction table for that month; an empty name skips the
                        ' month without inserting anything.
                        dtpFinMonth = GetTrnMonthTableName(dtpFinYear, True)
                        If dtpFinMonth <> "" Then
                            ' By crdr code: below 4 counts as credit, above 3 as debit, 1 as cash
                            ' credit and 4 as cash debit. Only rows with status 0, authorised 1, a
                            ' type below 26 and an account number below 9999000000000 count. The
                            ' dates run from the month's first day to the day before the next
                            ' month's first day, for example 1 April to 30 April.
                            pSQL = "insert into " & tmpTableTrn & " select d.acno," & _
                                   " sum(case when crdr <4 then amount else 0 end)as CrTurnOver, " & _
                                   " sum(case when crdr >3 then amount else 0 end) as DrTurnOver, " & _
                                   " sum(case when crdr =1 then amount else 0 end) as CrCashTurnOver, " & _
                                   " sum(case when crdr =4 then amount else 0 end) as DrCashTurnOver " & _
                                   " from " & dtpFinMonth & " d " & _
                                   " where(isnull(d.status, 0) = 0 And isnull(d.authorised, 0) = 1 And d.type Is Not null And d.type < 26" & _
                                   " And d.acno < 9999000000000) " & _
                                   " and d.trndate between '" & GetDateStringForSQL(dtpFinYear, False) & "' and '" & GetDateStringForSQL(dtpFinYear.AddMonths(1).AddDays(-1), False) & "' " & _
                                   " group by d.acno"
                            Call ExecuteQuery(pSQL, True, 180)

                            ' Adds cash turnover for transfer legs (crdr 3 or 6) on non-HO
                            ' accounts where branchcode differs from transactioncode, when a cash
                            ' leg (crdr 1 or 4) on a branch HO account in the same batch has the
                            ' same date, the same amount and a non-zero fundstrf. Ordinary
                            ' turnover is 0 here because the first insert already counted crdr 3
                            ' as credit and 6 as debit.
                            pSQL = "insert into " & tmpTableTrn & " select d.acno, 0 as CrTurnOver, 0 as DrTurnOver,  " & _
                                   " sum(case when crdr =3 then amount else 0 end) as CrCashTurnOver,  " & _
                                   " sum(case when crdr =6 then amount else 0 end) as DrCashTurnOver  " & _
                                     " from ( " & _
                                        " select t.acno,t.trndate,t.amount,t.crdr,t.authorised,t.status,t.type from  " & dtpFinMonth & "  t " & _
                                        "where   t.trndate between '" & GetDateStringForSQL(dtpFinYear, False) & "' and '" & GetDateStringForSQL(dtpFinYear.AddMonths(1).AddDays(-1), False) & "' " & _
                                        " and tdbatchnumber in( " & _
                                        " select tdbatchnumber from  " & dtpFinMonth & "  where " & _
                                        " crdr in(1,4) And type < 26 and status = 0  " & _
                                        " and trndate = t.trndate and t.amount = amount and isnull(authorised,0)=1" & _
                                        " and fundstrf<> 0 and acno in (select hoaccountnumber from branchhoaccounts)) " & _
                                        " and crdr in(3,6) and branchcode <> transactioncode and acno  not in (select hoaccountnumber from branchhoaccounts) " & _
                                        " And type < 21 and status = 0 and isnull(authorised,0)=1 " & _
                                        " )d   where(isnull(d.status, 0) = 0 And isnull(d.authorised, 0) = 1 And d.type Is Not null And d.type < 26  " & _
                                        " And d.acno < 9999000000000)  " & _
                                        " group by d.acno "
                            Call ExecuteQuery(pSQL, True, 180)
                        End If
                        ' dtpFinYear always stays on the first of a month, so the next pass covers
                        ' the whole following month.
                        dtpFinYear = dtpFinYear.AddMonths(1)
                    Loop
                    tmpTableTrnFinal = "tmpTurnOverFinal" & Now.Hour & Now.Second
                    DeleteDummyTable(tmpTableTrnFinal)
                    ' Each account can have up to two rows per month in the working table; this
                    ' sums them into one row per account for the left join below.
                    pSQL = "select  AcNo,CrTurnOver =  sum(CrTurnOver), DrTurnOver = sum(DrTurnOver), CrCashTurnOver =  sum(CrCashTurnOver), DrCashTurnOver =  sum(DrCashTurnOver) into  " & tmpTableTrnFinal & " from  " & tmpTableTrn & " group by acno  "
                    Call ExecuteQuery(pSQL, True, 180)
                    ' Only the summed table is needed from here, so the per-month table is
                    ' dropped.
                    DeleteDummyTable(tmpTableTrn)
                End If
                ' T-SQL layout: the 15-character header, BSRCode 20 at 16, account number
                ' right-aligned with spaces in 20 at 36, type code 2 at 56, name 80 at 58, holder
                ' letter at 138, status letter at 139, opening date as YYYY-MM-DD at 140, risk
                ' code 2 at 150, then turnovers right-aligned in 20 at 152/172/192/212, and 'N' at
                ' 232. The risk code comes from cash credit turnover: 1500000 falls in 1000000 to
                ' below 2500000 and gives 'A2'. A null turnover fails every test and gives 'XX'.
                ' Accounts with no turnover row still appear through the left join, with turnovers
                ' of 0. Closed accounts (status 9) are kept when their closing date is on or after
                ' pDate.
                pSQL = " select Distinct IDENTITY(int, 1,1) AS Auto, " & _
                       " left(isnull('RAC','') + space(3),3) +  " & _
                       " Right('00' + rtrim(ltrim(convert(char(2),'" & pMonth & "'))),2) + " & _
                       " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " & _
                       " left(isnull('000001','') + space(6),6) +  " & _
                       " left(isnull(b.BSRCode,'') + space(20),20) +  " & _
                       "  right(space(20) + rtrim(ltrim(convert(char(20),a.Acno))),20) + " & _
                       " isnull(case  when  a.baseType = 2  then 'BS' When  a.baseType = 3  then 'BC' When a.baseType = 4  then 'BR' end  ,'ZZ')  + " & _
                       "   left(isnull(a.Name,'') + space(80),80) + " & _
                       "  isnull(case when  co.descr Like '%Individual%' then 'A' " & _
                       "  when  co.descr like '%Legal Person/Entity Excluding%' then 'B' " & _
                       " when  co.descr like '%Central/ State Government Owned undertaking%' then 'D' " & _
                       " when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') + " & _
                       "  left(isnull(case  a.status" & _
                       " when  1 then 'A'" & _
                       " when 2 then 'I'" & _
                       " when 3 then 'D'" & _
                       " when 9 then 'C'" & _
                       " when 10 then 'F'" & _
                       " else 'Z' END,'') + space(1),1) +  " & _
                       "  Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(a.OpeningDate)),'')  )),4) + '-' + " & _
                       " Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(a.OpeningDate)),'')  )),2)  + '-' + " & _
                       " Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(a.OpeningDate)),'')   ) ),2) + " & _
                       " left(isnull(case  " & _
                       "when  am.CrCashTurnOver >= 2500000 then 'A1' " & _
                       "when  am.CrCashTurnOver >= 1000000 and am.CrCashTurnOver < 2500000   then 'A2' " & _
                       "when  am.CrCashTurnOver < 1000000  then 'A3'  else 'XX' END,'') + space(2),2) +  " & _
                       "  Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrTurnOver,0)),0),'.','')))),20) + " & _
                       " Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrTurnOver,0)),0),'.','')))),20) + " & _
                       " Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrCashTurnOver,0)),0),'.','')))),20) + " & _
                       " Right(space(20) + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrCashTurnOver,0)),0),'.','')))),20) + " & _
                       " 'N'   as Col1  " & _
                       "Into " & TempTable & _
                       "  from  ARFTRN t, Accounts a left outer join " & tmpTableTrnFinal & " am  on a.acno = am.acno ,BranchMaster B , Customer c Left Outer Join Constitution co on co.code = c.Constitution  " & _
                       "where t.acno = a.acno and" & _
                       " (IsNull(a.status,0) <> 9 or (isnull(a.status,0)=9 and a.closingdate >='" & CDate(pDate).ToString(SQLDATEFORMAT(False)) & "'))  " & _
                       "and Isnull(a.Authorised,0)  = 0 and " & _
                       " a.branchCode = b.code and" & _
                       " a.acno between " & pFAcno & " and " & pTAcno & _
                       " and c.Code = a.CustomerNumber "
            End If
            ' Creates ARFACC; the slicing and returning queries below read from it.
            Call ExecuteQuery(pSQL, True, 180)
            ' The summed turnover table is only needed while ARFACC is built, so it is dropped
            ' here.
            DeleteDummyTable(tmpTableTrnFinal)
            '******************** From File create CSV Format
            ' Generate CSV file for Month
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Same renumbering as the branch records: the '000001' placeholder becomes Auto
                ' zero-padded to 6, and Col1 continues from position 16.
                pSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )   || substr(col1,16,212) from " & TempTable & " "
            Else
                ' Each record starts with Auto right-aligned in 6, then the constant 1
                ' right-aligned in 8 ('       1'). Col1 follows from position 16, so the type,
                ' month, year and file code are left out.
                pSQL = "select " & _
                    " Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) +" & _
                    "Right(space(8) + rtrim(ltrim(convert(char(8),1))),8)  " & _
                    " + substring(col1,16,231) from " & TempTable
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Offsets follow the Oracle build layout; csvRiskCat reads the fixed 'A' at 133,
                ' and csvOpdate is the eight DDMMYYYY characters.
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " & _
                    " subStr(col1,4,2) as cstMonth, " & _
                   " subStr(col1,6,4) as csvYear, " & _
                   " Auto as LineNumber, " & _
                   " subStr(col1,10,6) as csvFileCode," & _
                    " subStr(col1,16,7) as csvBSRCode," & _
                   " subStr(col1,23,20) as csvAcNo," & _
                   " subStr(col1,43,80) as csvAcName," & _
                   " subStr(col1,123,1) as csvBasetype," & _
                   " subStr(col1,124,1) as csvInstitute," & _
                   " subStr(col1,125,8) as csvOpdate," & _
                   " subStr(col1,133,1) as csvRiskCat," & _
                   " subStr(col1,134,20) as csvCrTurnOver," & _
                   " subStr(col1,154,20) as csvDrTurnOver," & _
                   " subStr(col1,174,20) as csvCrCashTurnOver," & _
                   " subStr(col1,194,20) as csvDrCashTurnOver from ARFACC", "", True)
            ElseIf (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                ' Used when CTRCSVTYPE is "2": the default layout without csvFileCode or
                ' csvRepSrNo, with csvReportSrNo fixed at 0.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                    " substring(col1,4,2) as cstMonth, " & _
                   " substring(col1,6,4) as csvYear, " & _
                   " Auto as LineNumber, " & _
                   " 0 as csvReportSrNo, " & _
                    " substring(col1,16,20) as csvBSRCode, " & _
                   " substring(col1,36,20) as csvAcNo, " & _
                   " substring(col1,56,2) as csvAcType,  " & _
                   " substring(col1,58,80) as csvAcName, " & _
                   " substring(col1,138,1) as csvAcHolderType, " & _
                   " substring(col1,139,1) as csvAcStatus, " & _
                   " substring(col1,140,10) as csvOpdate, " & _
                   " substring(col1,150,2) as csvRiskCat, " & _
                   " substring(col1,152,20) as csvCrTurnOver, " & _
                   " substring(col1,172,20) as csvDrTurnOver," & _
                   " substring(col1,192,20) as csvCrCashTurnOver," & _
                   " substring(col1,212,20) as csvDrCashTurnOver ," & _
                   " substring(col1,232,1) as csvNoTrnReported from ARFACC", "", True)
            Else
                ' Default layout: mReportSrNo goes in as the text literal csvRepSrNo, next to a
                ' csvReportSrNo that is always 0. csvNoTrnReported reads the constant 'N' at
                ' position 232.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                    " substring(col1,4,2) as cstMonth, " & _
                   " substring(col1,6,4) as csvYear, " & _
                   " Auto as LineNumber," & _
                   " '" & mReportSrNo & "' as csvRepSrNo, " & _
                   " substring(col1,10,6) as csvFileCode," & _
                   " 0 as csvReportSrNo, " & _
                    " substring(col1,16,20) as csvBSRCode, " & _
                   " substring(col1,36,20) as csvAcNo, " & _
                   " substring(col1,56,2) as csvAcType,  " & _
                   " substring(col1,58,80) as csvAcName, " & _
                   " substring(col1,138,1) as csvAcHolderType, " & _
                   " substring(col1,139,1) as csvAcStatus, " & _
                   " substring(col1,140,10) as csvOpdate, " & _
                   " substring(col1,150,2) as csvRiskCat, " & _
                   " substring(col1,152,20) as csvCrTurnOver, " & _
                   " substring(col1,172,20) as csvDrTurnOver," & _
                   " substring(col1,192,20) as csvCrCashTurnOver," & _
                   " substring(col1,212,20) as csvDrCashTurnOver ," & _
                   " substring(col1,232,1) as csvNoTrnReported from ARFACC", "", True)
            End If
            ' Returns the renumbered records built by pSQL, while the caller reads the split
            ' fields through dtCSV.
            Return OpenDataTable(pSQL, "", True)
        Catch ex As Exception
            ' Rethrows any failure wrapped with this method's name; work tables created before the
            ' failure are not dropped here.
            Throw LANVOVEXError(ex, "GetCBSACCNEW", gModuleName, True)
        End Try
    End Function


End Class
