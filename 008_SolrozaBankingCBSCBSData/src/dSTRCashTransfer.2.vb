' Builds fixed-width text records for branch ("BRC") and account ("RAC") report files, with
' separate SQL for Oracle and for SQL Server. Each method drops and recreates a working table,
' CBSBRC or CBSACC, that holds an Auto row number and one concatenated Col1 string per row. It
' then returns a query result in which positions 10–15 of Col1 are replaced by the zero-padded row
' number. Through the ByRef dtCSV argument it also hands back the same rows split into named
' columns. On SQL Server, GetCBSACC first sums turnover month by month, from April of pDate's
' financial year up to pEndDate, into temporary tables that it joins and then drops. GetCBSACC
' also reads a CBSTRN table, so that table must already exist when it is called.
Imports Solroza.Banking.CBS.Enums
Partial Public Class dSTRCashTransfer
    Inherits clsCommon

    ''' <summary>
    ''' Returns one fixed-width BRC line per BranchMaster row whose Code lies between pFBr and pTBr
    ''' inclusive. The branch codes are concatenated straight into the SQL text. When dtCSV is
    ''' passed, it is replaced with a column-by-column view of the same rows.
    ''' </summary>
    Public Function GetCBSBRC(ByVal pDate As Object, ByVal pFBr As Integer, ByVal pTBr As Integer, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Try
            ' The string is split as "year|month", with the year first. A value without "|" throws
            ' on the index and is rethrown through LANVOVEXError.
            Dim sMonYear As String = GetMonYearForDate(pDate)
            Dim smonths = Split(sMonYear, "|")
            Dim sYear As String = smonths(0)
            Dim sMonth As String = smonths(1)


            ' The working table must not exist before it is created: Oracle uses CREATE TABLE AS
            ' and SQL Server uses SELECT INTO, and both fail on an existing name. TempTable is
            ' reassigned at the start of each method.
            TempTable = "CBSBRC"
            DeleteDummyTable(TempTable)
            Dim sSQL As String

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Col1 layout, 1-based: 1–3 "BRC", 4–5 month, 6–9 year, 10–15 "000001", 16–95
                ' name, 96–102 BSR code, 103–112 filler, 113–337 five 45-character
                ' address/city/state fields, 338–343 pin, 344–373 phone, 374–403 fax, 404–453
                ' email. Each text field is padded with spaces and then cut to width. The pin is
                ' prefixed with a space and five zeros, and only its last six characters are kept,
                ' so "1234" becomes "001234".
                sSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " & _
                "'BRC' || " & _
                "  '" & Right("00" & sMonth, 2) & "'" & _
                " ||  " & Right("0000" & sYear, 4) & _
                " ||  '000001' ||  " & _
                " substr(b.Name || rpad(' ',80,' '),1,80) || " & _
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
                " from BranchMaster B " & _
                " Where  Code between " & pFBr & " and " & pTBr & ""
            Else
                ' Same layout as the Oracle branch. IDENTITY(int,1,1) numbers the rows, which SQL
                ' Server allows only inside SELECT INTO. Here the month is quoted text
                ' right-aligned with zeros, so month "4" gives "04" and year "2024" stays "2024".
                sSQL = " select  IDENTITY(int, 1,1) AS Auto, left(isnull('BRC','') + space(3),3) +  " & _
              " Right('00' + rtrim(ltrim(convert(char(2),'" & sMonth & "'))),2) +  Right('0000' + rtrim(ltrim(convert(char(4),'" & sYear & "'))),4) + " & _
              " left(isnull('000001','') + space(6),6) +  " & _
              " left(isnull(b.Name,'') + space(80),80) +   " & _
                " left(isnull(b.BSRCode,'') + space(7),7) +   " & _
              " left(isnull('xxxxxxxxxx','') + space(10),10) + " & _
              " left(isnull(b.address1,'') + space(45),45) +   " & _
              " left(isnull(b.address2,'') + space(45),45) +   " & _
              " left(isnull(b.address3,'') + space(45),45) +   " & _
              " left(isnull(b.city,'') + space(45),45) +   " & _
              " left(isnull(b.state,'') + space(45),45) +   " & _
              " Right('000000' + rtrim(ltrim(convert(char(6),isnull(b.Pin,'')))),6) +  " & _
                " left(isnull(b.Phone1,'') + space(30),30) +   " & _
                " left(isnull(b.Fax,'') + space(30),30) +   " & _
                " left(isnull(b.Email,'') + space(50),50)  as Col1 " & _
                " Into " & TempTable & "  from BranchMaster B " & _
              " Where  Code between " & pFBr & " and " & pTBr & ""
            End If

            ExecuteQuery(sSQL, , 180)


            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Rebuilds each line with the row number in place of the fixed "000001". Auto 12
                ' becomes "000012" via the last six characters of the padded string. Everything
                ' from position 16 onward is appended unchanged, and the requested length of 452
                ' covers the remaining 438 characters.
                sSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )  " & _
                " || substr(col1,16,452) from " & TempTable & " "
            Else
                sSQL = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)  " & _
                " + substring(col1,16,452) from " & TempTable & " "
            End If


            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                ' These substrings read straight from the stored Col1, not from the renumbered
                ' query above. As a result csvFileCode is "000001" on every row, and the line
                ' number is carried separately in LineNumber. The positions must be kept in step
                ' with the layout at creation.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " & _
                      " substr(col1,4,2) as cstMonth, " & _
                      " substr(col1,6,4) as csvYear, " & _
                      " Auto as LineNumber, " & _
                      " substr(col1,10,6) as csvFileCode, " & _
                      " substr(col1,16,80) as csvBRName, " & _
                      " substr(col1,96,7) as csvBSRCode, " & _
                      " substr(col1,103,10) as csvFiller1, " & _
                      " substr(col1,113,45) as csvAdd1, " & _
                      " substr(col1,158,45) as csvAdd2, " & _
                      " substr(col1,203,45) as csvAdd3, " & _
                      " substr(col1,248,45) as csvCity, " & _
                      " substr(col1,293,45) as csvState, " & _
                      " substr(col1,338,6) as csvPin, " & _
                      " substr(col1,344,30) as csvPhone1, " & _
                      " substr(col1,374,30) as csvFax, " & _
                      " substr(col1,404,50) as csvemail from CBSBRC ", "", True)

            ElseIf (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                ' CTRCSVTYPE is checked only for SQL Server. Appending "" turns a missing setting
                ' into an empty string instead of Nothing. The value "2" selects the same columns
                ' minus csvFileCode.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                        " substring(col1,4,2) as cstMonth, " & _
                        " substring(col1,6,4) as csvYear, " & _
                        " Auto as LineNumber, " & _
                        " substring(col1,16,80) as csvBRName, " & _
                        " substring(col1,96,7) as csvBSRCode, " & _
                        " substring(col1,103,10) as csvFiller1, " & _
                        " substring(col1,113,45) as csvAdd1, " & _
                        " substring(col1,158,45) as csvAdd2, " & _
                        " substring(col1,203,45) as csvAdd3, " & _
                        " substring(col1,248,45) as csvCity, " & _
                        " substring(col1,293,45) as csvState, " & _
                        " substring(col1,338,6) as csvPin, " & _
                        " substring(col1,344,30) as csvPhone1, " & _
                        " substring(col1,374,30) as csvFax, " & _
                        " substring(col1,404,50) as csvemail from CBSBRC ", "", True)

            Else

                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                      " substring(col1,4,2) as cstMonth, " & _
                      " substring(col1,6,4) as csvYear, " & _
                      " Auto as LineNumber, " & _
                      " substring(col1,10,6) as csvFileCode, " & _
                      " substring(col1,16,80) as csvBRName, " & _
                      " substring(col1,96,7) as csvBSRCode, " & _
                      " substring(col1,103,10) as csvFiller1, " & _
                      " substring(col1,113,45) as csvAdd1, " & _
                      " substring(col1,158,45) as csvAdd2, " & _
                      " substring(col1,203,45) as csvAdd3, " & _
                      " substring(col1,248,45) as csvCity, " & _
                      " substring(col1,293,45) as csvState, " & _
                      " substring(col1,338,6) as csvPin, " & _
                      " substring(col1,344,30) as csvPhone1, " & _
                      " substring(col1,374,30) as csvFax, " & _
                      " substring(col1,404,50) as csvemail from CBSBRC ", "", True)

            End If


            ' The renumbered query is run only after dtCSV has been filled. Both read the same
            ' CBSBRC rows, and the table is left in place after the call.
            Return OpenDataTable(sSQL, "", True)

        Catch ex As Exception
            ' Every failure, including a bad split of the month/year string, leaves through
            ' LANVOVEXError tagged with this method's name.
            Throw basGen.LANVOVEXError(ex, "GetCBSBRC", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns one fixed-width RAC line per authorised account in the acno range pFAcno to pTAcno
    ''' that appears in CBSTRN. On SQL Server, an account frozen between pDate and pEndDate also
    ''' qualifies. pEndDate is converted with CDate before any SQL runs, and it also bounds the
    ''' turnover loop.
    ''' </summary>
    Public Function GetCBSACC(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByVal pEndDate As Object = Nothing, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Try
            Dim sMonYear As String = GetMonYearForDate(pDate)
            Dim smonths = Split(sMonYear, "|")
            Dim sYear As String = smonths(0)
            Dim sMonth As String = smonths(1)
            Dim FYDate As Date
            Dim dMonth As String
            Dim dateformat As String
            Dim sSQL As String
            Dim sTempTable As String
            Dim TempTable1 As String
            ' The end date is formatted as ddMMyyyy. The SQL Server CSV views emit it as a
            ' constant cstDate column instead of separate month and year columns.
            dateformat = CDate(pEndDate).ToString("ddMMyyyy")
            TempTable = "CBSACC"

            DeleteDummyTable(TempTable)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Col1 layout: 1–3 "RAC", 4–9 month and year, 10–15 "000001", 16–22 BSR code,
                ' 23–42 account number zero-padded to 20, 43–122 name, 123 base type (2→A, 3→B,
                ' 4→C, else Z), 124 constitution code, 125–132 opening date DDMMYYYY, 133 constant
                ' "A", then four 20-digit turnover fields ending at 213. The constitution CASE
                ' tests "Owned undertaking" before the shorter "Central/ State Government"
                ' pattern, because the shorter pattern would also match it. Oracle takes turnover
                ' directly from AccountMaster.
                sSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " & _
              " 'RAC' || " & _
              "  '" & Right("00" & sMonth, 2) & "'" & _
              " ||  " & Right("0000" & sYear, 4) & _
              " ||  '000001' ||  " & _
              " substr(b.BSRCode || rpad(' ',7,' '),1,7) || " & _
              " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " & _
              " substr(a.Name || rpad(' ',80,' '),1,80) || " & _
              " NVL(case  when  a.baseType = 2  then 'A' When  a.baseType = 3  then 'B' When a.baseType = 4  then 'C' end  ,'Z') || " & _
              " NVL(case when  co.descr Like '%Individual%' then 'A'  " & _
              " when  co.descr like '%Legal Person/Entity Excluding%' then 'B'  " & _
              " when  co.descr like '%Central/ State Government Owned undertaking%' then 'D'  " & _
              " when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') || " & _
              " to_char(a.OpeningDate,'DD') ||  " & _
              "   to_char(a.OpeningDate,'MM') ||  " & _
              "   to_char(a.OpeningDate,'YYYY') || " & _
              "  'A' ||  " & _
              " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))))-19 ) || " & _
              " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))))-19 ) || " & _
              " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) || " & _
              " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) as Col1  " & _
              " from  Accounts a ,BranchMaster B , AccountMaster am ,Customer c Left Outer Join Constitution co on co.code = c.Constitution " & _
              " where a.acno in (select acno from CBSTRN) and a.acno = am.acno and NVL(a.status,0) <> 9 and" & _
              " NVL(a.Authorised,0)  = 0 and  a.branchCode = b.code " & _
                " and a.acno between " & pFAcno & " and " & pTAcno & " and c.Code = a.CustomerNumber "
            Else


                ' Turnover is rebuilt from transactions only on SQL Server and only when pDate is
                ' given. Otherwise TempTable1 is never assigned before the main query joins it.
                If Not IsNothing(pDate) Then
                    ' Finds the 1 April that starts the financial year containing pDate. Worked
                    ' example: 15-Feb-2024 falls in January–March, so it gives 01-Apr-2023. A
                    ' pDate of 10-May-2024 gives 01-Apr-2024.
                    FYDate = "01-Apr-" & IIf(CDate(pDate).Month >= 1 And CDate(pDate).Month <= 3, CDate(pDate).Year - 1, CDate(pDate).Year)
                    ' The name is built from the current hour and second. For example, a call at
                    ' 14:05:07 uses "tmpTurnover147".
                    sTempTable = "tmpTurnover" & Now.Hour & Now.Second
                    DeleteDummyTable(sTempTable)
                    ' The WHERE 1=2 condition copies the column types of dailytransactions, acno
                    ' and Amount, into an empty table without copying any rows.
                    sSQL = "select acno,Amount as CrTurnOver,Amount as DrTurnOver,Amount as CrCashTurnOver " & _
                                   ",Amount as DrCashTurnOver into " & sTempTable & " from " & _
                                   " dailytransactions where 1=2 "
                    ExecuteQuery(sSQL, , 180)
                    ' Each pass covers one whole calendar month starting at FYDate. If pEndDate is
                    ' 15-Jun, the June pass still sums 01-Jun to 30-Jun.
                    While FYDate <= CDate(pEndDate)
                        dMonth = GetTrnMonthTableName(FYDate, True)
                        ' An empty table name means the month has no transaction table, and that
                        ' month is skipped.
                        If dMonth <> "" Then
                            ' Sums per account for the month, counting only rows with status 0,
                            ' authorised 1, a non-null type below 26 and acno below 9999000000000.
                            ' crdr values 1–3 count as credit, 4 and above as debit, 1 as cash
                            ' credit and 4 as cash debit. The date range runs from the month's
                            ' first day to AddMonths(1).AddDays(-1), e.g. 01-Apr to 30-Apr.
                            sSQL = "insert into " & sTempTable & " select d.acno, " & _
                                       " sum(case when crdr <4 then amount else 0 end)as CrTurnOver, " & _
                                      " sum(case when crdr >3 then amount else 0 end) as DrTurnOver, " & _
                                      " sum(case when crdr =1 then amount else 0 end) as CrCashTurnOver, " & _
                                      " sum(case when crdr =4 then amount else 0 end) as DrCashTurnOver " & _
                                      " from " & dMonth & " d " & _
                                      " where(isnull(d.status, 0) = 0 And isnull(d.authorised, 0) = 1 And d.type Is Not null " & _
                                      " And d.type < 26 And d.acno < 9999000000000)  and d.trndate between '" & GetDateStringForSQL(FYDate, False) & "' and '" & GetDateStringForSQL(FYDate.AddMonths(1).AddDays(-1), False) & "'  group by d.acno"
                            ExecuteQuery(sSQL, , 180)
                            ' Adds more cash turnover from transfer legs: crdr 3 counts as credit
                            ' and crdr 6 as debit. A leg qualifies when its batch, date and amount
                            ' match a cash leg (crdr 1 or 4) on an account listed in
                            ' branchhoaccounts with fundstrf non-zero. The leg itself must be on
                            ' an account outside branchhoaccounts, with branchcode differing from
                            ' transactioncode and type below 21. These rows set zero for the
                            ' non-cash totals.
                            sSQL = "insert into " & sTempTable & " select d.acno, 0 as CrTurnOver, 0 as DrTurnOver, " & _
                               " sum(case when crdr =3 then amount else 0 end) as CrCashTurnOver,  " & _
                               " sum(case when crdr =6 then amount else 0 end) as DrCashTurnOver  " & _
                               " from ( " & _
                               " select t.acno,t.trndate,t.amount,t.crdr,t.authorised,t.status,t.type from  " & dMonth & " t" & _
                               " where  " & _
                               " t.trndate between '" & GetDateStringForSQL(FYDate, False) & "' and '" & GetDateStringForSQL(FYDate.AddMonths(1).AddDays(-1), False) & "' " & _
                               " and tdbatchnumber in( " & _
                               " select tdbatchnumber from  " & dMonth & " where  crdr in(1,4) And type < 26 and status = 0  " & _
                               " and trndate = t.trndate and t.amount = amount and isnull(authorised,0)=1 and fundstrf<> 0 and acno in (select hoaccountnumber from branchhoaccounts)) " & _
                               " and crdr in(3,6) and branchcode <> transactioncode and acno  not in (select hoaccountnumber from branchhoaccounts) " & _
                               " And type < 21 and status = 0 and isnull(authorised,0)=1 " & _
                               " )d " & _
                               " where(isnull(d.status, 0) = 0 And isnull(d.authorised, 0) = 1 And d.type Is Not null And d.type < 26   And d.acno < 9999000000000)  " & _
                               " group by d.acno "

                            ExecuteQuery(sSQL, , 180)
                        End If
                        ' Moving on from the first of the month keeps every later FYDate on day 1.
                        FYDate = FYDate.AddMonths(1)
                    End While
                    TempTable1 = "tmpTurnOverFinal" & Now.Hour & Now.Second
                    DeleteDummyTable(TempTable1)
                    ' The month loop leaves several rows per account, two per month. This step
                    ' sums them into one row per acno, and the main query then left-joins that
                    ' result.
                    sSQL = "select  AcNo,CrTurnOver =  sum(CrTurnOver), " & _
                           " DrTurnOver = sum(DrTurnOver), " & _
                           " CrCashTurnOver =  sum(CrCashTurnOver), " & _
                           " DrCashTurnOver =  sum(DrCashTurnOver) into  " & TempTable1 & _
                           " from  " & sTempTable & _
                           " group by acno  "
                    ExecuteQuery(sSQL, , 180)
                    DeleteDummyTable(sTempTable)
                End If

                ' Same field layout as the Oracle branch. Turnover comes from the summed temp
                ' table, and an account with no turnover rows gets twenty zeros through IsNull.
                ' Worked example: 12345.67 rounds to 12346 and becomes "00000000000000012346". An
                ' opening date of 5 Mar 2019 gives "05032019". Accounts qualify when present in
                ' CBSTRN, or when they have Status 10 and an active AccountFreez row dated between
                ' pDate and pEndDate. Closed accounts (status 9) are kept only if closed on or
                ' after pDate.
                sSQL = " select Distinct IDENTITY(int, 1,1) AS Auto, left(isnull('RAC','') + space(3),3) +  " & _
"Right('00' + rtrim(ltrim(convert(char(2),'" & sMonth & "'))),2) +  Right('0000' + rtrim(ltrim(convert(char(4),'" & sYear & "'))),4) + " & _
"left(isnull('000001','') + space(6),6) +  " & _
 "left(isnull(b.BSRCode,'') + space(7),7) + " & _
 "Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.Acno))),20) + " & _
 "left(isnull(a.Name,'') + space(80),80) + " & _
 "isnull(case  when  a.baseType = 2  then 'A' When  a.baseType = 3  then 'B' When a.baseType = 4  then 'C' end  ,'Z') +  " & _
  "  isnull(case when  co.descr Like '%Individual%' then 'A'  " & _
  "when  co.descr like '%Legal Person/Entity Excluding%' then 'B'  " & _
  "when  co.descr like '%Central/ State Government Owned undertaking%' then 'D'  " & _
  "when  co.descr like '%Central/ State Government%' then 'C' end ,'Z') + " & _
  " Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(a.OpeningDate)),'')   ) ),2) + " & _
  "Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(a.OpeningDate)),'')  )),2) + " & _
  "Right('0000' + rtrim(ltrim(  isnull(convert(char(4),year(a.OpeningDate)),'')  )),4) + " & _
 "left(isnull('A','') + space(1),1) +  " & _
  "  Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrTurnOver,0)),0),'.','')))),20) + " & _
   " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrTurnOver,0)),0),'.','')))),20) + " & _
   " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.CrCashTurnOver,0)),0),'.','')))),20) + " & _
   " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),replace(IsNull(convert(bigint,round(am.DrCashTurnOver,0)),0),'.','')))),20)  as Col1 " & _
 " Into " & TempTable & "  from  " & _
    "  Accounts a left outer join CBSTRN t on a.acno =t.acno " & _
    " left outer join " & TempTable1 & " am  on a.acno = am.acno" & _
    ",BranchMaster B , Customer c Left Outer Join Constitution co on co.code = c.Constitution " & _
    " where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where " & _
    " a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(CDate(pDate), False) & "' and '" & GetDateStringForSQL(CDate(pEndDate), False) & "' " & _
    " and isnull(b.status,0) = 0)) and (IsNull(a.status,0) <> 9 or (isnull(a.status,0)=9 and a.closingdate >='" & CDate(pDate).ToString(SQLDATEFORMAT(False)) & "')) " & _
    " and Isnull(a.Authorised,0)  = 0 and  a.branchCode = b.code " & _
    " and a.acno between " & pFAcno & " and " & pTAcno & " and c.Code = a.CustomerNumber "

            End If

            ExecuteQuery(sSQL, , 180)
            ' The summed turnover table is dropped once CBSACC holds the finished lines.
            DeleteDummyTable(TempTable1)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Same renumbering as for branches. From position 16 onward, the 198 remaining
                ' characters fit within the requested 212.
                sSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )  " & _
                " || substr(col1,16,212) from " & TempTable & " "
            Else
                sSQL = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)  " & _
                " + substring(col1,16,212) from " & TempTable & " "
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                ' On Oracle, this view keeps month, year and csvFileCode. csvFileCode reads the
                ' stored "000001", not the line number.
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " &
                      " subStr(col1,4,2) as cstMonth, " &
                      " subStr(col1,6,4) as csvYear, " &
                      " Auto as LineNumber, " &
                      " subStr(col1,10,6) as csvFileCode," &
                      " subStr(col1,16,7) as csvBSRCode, " &
                      " subStr(col1,23,20) as csvAcNo, " &
                      " subStr(col1,43,80) as csvAcName, " &
                      " subStr(col1,123,1) as csvBasetype, " &
                      " subStr(col1,124,1) as csvInstitute, " &
                      " subStr(col1,125,8) as csvOpdate, " &
                      " subStr(col1,133,1) as csvRiskCat, " &
                      " subStr(col1,134,20) as csvCrTurnOver, " &
                      " subStr(col1,154,20) as csvDrTurnOver, " &
                      " subStr(col1,174,20) as csvCrCashTurnOver, " &
                      " subStr(col1,194,20) as csvDrCashTurnOver  from cbsacc", "", True)

            ElseIf (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                ' With CTRCSVTYPE set to "2", month and year are replaced by the constant cstDate,
                ' and csvFileCode is omitted.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " &
                       " '" & dateformat & "' as cstDate, " &
                       " Auto as LineNumber, " &
                       " substring(col1,16,7) as csvBSRCode, " &
                       " substring(col1,23,20) as csvAcNo, " &
                       " substring(col1,43,80) as csvAcName, " &
                       " substring(col1,123,1) as csvBasetype, " &
                       " substring(col1,124,1) as csvInstitute, " &
                       " substring(col1,125,8) as csvOpdate, " &
                       " substring(col1,133,1) as csvRiskCat, " &
                       " substring(col1,134,20) as csvCrTurnOver, " &
                       " substring(col1,154,20) as csvDrTurnOver, " &
                       " substring(col1,174,20) as csvCrCashTurnOver, " &
                            " substring(col1,194,20) as csvDrCashTurnOver from cbsacc", "", True)
            Else

                ' The default SQL Server view also uses cstDate, but keeps csvFileCode.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                       " '" & dateformat & "' as cstDate, " & _
                       " Auto as LineNumber, " & _
                       " substring(col1,10,6) as csvFileCode, " & _
                       " substring(col1,16,7) as csvBSRCode, " & _
                       " substring(col1,23,20) as csvAcNo, " & _
                       " substring(col1,43,80) as csvAcName, " & _
                       " substring(col1,123,1) as csvBasetype, " & _
                       " substring(col1,124,1) as csvInstitute, " & _
                       " substring(col1,125,8) as csvOpdate, " & _
                       " substring(col1,133,1) as csvRiskCat, " & _
                       " substring(col1,134,20) as csvCrTurnOver, " & _
                       " substring(col1,154,20) as csvDrTurnOver, " & _
                       " substring(col1,174,20) as csvCrCashTurnOver, " & _
                            " substring(col1,194,20) as csvDrCashTurnOver from cbsacc", "", True)

            End If

            ' The renumbered lines are returned after dtCSV has been filled. CBSACC remains for
            ' later reads.
            Return OpenDataTable(sSQL, "", True)

        Catch ex As Exception
            ' Every failure, including a failed CDate on pEndDate, leaves through LANVOVEXError
            ' tagged with this method's name.
            Throw basGen.LANVOVEXError(ex, "GetCBSACC", gModuleName, True)
        Finally
        End Try
    End Function

End Class
