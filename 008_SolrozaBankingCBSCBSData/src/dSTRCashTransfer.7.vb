' Produces a fixed-width customer information report for a range of account numbers, plus a copy
' of the same rows split into named columns, using the ARFINP work table as the meeting point.
' GetMonYearForDate supplies the month and year. DBType selects a single build statement that
' fills the table after DeleteDummyTable has removed any earlier copy. Only after ExecuteQuery has
' run that statement are two selects read from the table: one fills the ByRef dtCSV and the other
' is returned. TempTable and DBType are class members, not locals, and every exception leaves
' through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Transactions
Imports System.Web
Partial Public Class dSTRCashTransfer
    Inherits clsCommon

#Region " Get CBS Customer Information --  STR 16.02.2011"

    ''' <summary>
    ''' Builds the customer information file for accounts pFAcno to pTAcno (inclusive) in a work
    ''' table, then returns it as one column of fixed-width lines. dtCSV is filled from the same
    ''' rows, split into named columns. The month and year come from pDate. On SQL Server, pDate to
    ''' pEndDate is also the window for frozen accounts; the Oracle query does not use pEndDate.
    ''' </summary>
    Public Function GetCBSINPNEW(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Int16 = 0, Optional ByVal pEndDate As Object = Nothing) As DataTable

        ' The Try covers every step, so an exception from the date split, the table drop, the
        ' build statement or either select reaches the Catch. Nothing is rolled back there, so a
        ' failure after the build leaves ARFINP in the database. The next call runs
        ' DeleteDummyTable before it builds anything new. The Finally block is empty.
        Try

            ' The result is split on '|' with the year first and the month second. The Oracle
            ' query pads them to 2 and 4 digits, so month 3 becomes 03. The SQL Server query pads
            ' them inside SQL.
            Dim tDate As String = GetMonYearForDate(CType(pDate, Date))
            ' dateString is typed Object, so the array from Split is held late-bound and
            ' dateString(0) is resolved at run time, which compiles only with Option Strict Off.
            ' tMonth and tYear are plain strings that are concatenated straight into the SQL text,
            ' not passed as parameters.
            Dim dateString As Object, tMonth As String, tYear As String
            ' Split returns a String array. If the text from GetMonYearForDate contains no '|',
            ' the array has one element, so reading dateString(1) throws and the call ends in the
            ' Catch. Any third part after a second '|' is ignored.
            dateString = Split(tDate, "|")
            ' In the Oracle statement the year is concatenated without quotes, so Oracle reads it
            ' as a number and turns it back into text inside the || chain. In the SQL Server
            ' statement it sits inside quotes and convert(char(4), ...) followed by Right pads it
            ' to four characters.
            tYear = dateString(0)
            ' Both statements left-pad the month with zeros to two characters, so '3' and '03'
            ' produce the same record text at positions 4-5. A longer value keeps its last two
            ' characters in the Oracle text, because VB Right trims it, and its first two
            ' characters on SQL Server, because convert(char(2), ...) truncates.
            tMonth = dateString(1)
            ' The CSV queries below read ARFINP by name rather than through TempTable, so the two
            ' must stay the same.
            TempTable = "ARFINP"
            ' Str holds the build statement until ExecuteQuery runs. It is then overwritten with
            ' the output select, and that is the query the Return line runs. The CSV query is
            ' handed straight to OpenDataTable and never stored in Str.
            Dim Str As String

            ' Both CREATE TABLE AS SELECT and SELECT INTO fail if the table already exists, so any
            ' table left by an earlier run is dropped first.
            DeleteDummyTable(TempTable)
            ' Only the Oracle value takes this branch; any other DBType builds the SQL Server
            ' statement. The branches differ in content as well as dialect. The Oracle lines all
            ' carry relation A, and the customer on each one is the JointNames.CustNo customer,
            ' with no frozen-account window. In Oracle the EN-US filters on Occupation and Country
            ' sit in the WHERE clause, so a customer with no matching row in either table drops
            ' out despite the (+) joins. Oracle treats NULL in || as empty text, so a NULL name
            ' becomes 80 spaces.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle builds the work table with CREATE TABLE AS SELECT. Rownum becomes the
                ' Auto line number. Numbers are zero-padded by taking the last N characters of a
                ' zero string joined to the value. For example, acno 12345 becomes
                ' 00000000000000012345 and customer code 77 becomes 0000000077. Text fields are
                ' padded with spaces and cut to width. Layout: 1-3 INP, 4-5 month, 6-9 year, 10-15
                ' file code, 16-22 BSR, 23-42 account number, 43 relation, 44-123 name, 124-133
                ' customer number, 134-213 father, 214-263 occupation, 264-271 birth date
                ' DDMMYYYY, 272 sex, 273-274 country, 275 ID type. A passport, ElectroCard or PAN
                ' that is NULL or '0' counts as absent, and 'Z' means none is present. Only
                ' accounts that are in ARFTRN and have a JointNames row are included. Status 9 is
                ' excluded, and a NULL Authorised counts as 0.
                Str = "    " & _
                  "Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto,  " & _
                  " 'INP' ||    " & _
                    "'" & Microsoft.VisualBasic.Right("00" & tMonth, 2) & "' ||  " & _
                      "" & Microsoft.VisualBasic.Right("0000" & tYear, 4) & _
                      " ||  '000001' ||" & _
                    "  substr((select nvl(BsrCode,' ') from Branchmaster where code = a.branchcode) || rpad(' ',7,' '),1,7) ||" & _
                     "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) ||" & _
                      "  'A' ||" & _
                     "  substr(C.Name || rpad(' ',80,' '),1,80) ||" & _
                     "  substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))))-9 ) ||" & _
                    "  substr(C.FatherName || rpad(' ',80,' '),1,80) ||" & _
                     "  substr(O.Descr || rpad(' ',50,' '),1,50) ||" & _
                    "  to_char(c.BirthDate,'DD') ||" & _
                     "     to_char(c.BirthDate,'MM') ||" & _
                     "     to_char(c.BirthDate,'YYYY') ||" & _
                     "    substr(C.Sex || rpad(' ',1,' '),1,1) ||" & _
                     "  substr(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))), length(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))))-1 ) ||" & _
                    "   NVL(case when NVL(c.PassportNumber,'0') <> '0' then 'A'" & _
                    "     when NVL(c.ElectroCard,'0') <> '0' Then 'B'" & _
                    "     When NVL(c.pan,'0') <> '0' then 'C' end, 'Z')  ||" & _
                     "  substr(' ' || rpad(' ',20,' '),1,20) ||" & _
                     "  substr(' ' || rpad(' ',20,' '),1,20) ||" & _
                     "  substr(' ' || rpad(' ',20,' '),1,20) ||" & _
                    "  substr(C.Pan || rpad(' ',10,' '),1,10) ||" & _
                    "  substr(C.ResAddress1 || rpad(' ',45,' '),1,45) ||" & _
                   "  substr(C.ResAddress2 || rpad(' ',45,' '),1,45) ||" & _
                      "  substr(C.ResAddress3 || rpad(' ',45,' '),1,45) ||" & _
                      "  substr(C.ResCity || rpad(' ',45,' '),1,45) ||" & _
                      "  substr(' ' || rpad(' ',45,' '),1,45) ||" & _
                      "  substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) ||" & _
                    "  substr(C.ResPhone1 || rpad(' ',30,' '),1,30) ||" & _
                    "  substr(C.CellPhone || rpad(' ',30,' '),1,30) ||" & _
                    "  substr(C.EmailId || rpad(' ',50,' '),1,50) ||" & _
                    "  substr(C.OffCity || rpad(' ',80,' '),1,80) ||" & _
                     "  substr(C.OfficeAddress1 || rpad(' ',45,' '),1,45) ||" & _
                    "  substr(C.OfficeAddress2 || rpad(' ',45,' '),1,45) ||" & _
                     "  substr(C.OfficeAddress3 || rpad(' ',45,' '),1,45) ||" & _
                     "  substr(C.OffCity || rpad(' ',45,' '),1,45) ||" & _
                      "  substr(' ' || rpad(' ',45,' '),1,45) ||" & _
                      "  substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))))-5 ) ||" & _
                      "  substr(C.OffPhone2 || rpad(' ',30,' '),1,30) as  Col1" & _
                     "   From (select acno from  ARFTRN Group by acno )t," & _
                      " Customer C," & _
                      "Accounts a," & _
                      " Occupation O,Country co ,JointNames j" & _
                     "   where t.acno = a.acno and t.acno = j.acno and a.acno = j.acno" & _
                      "  and j.CustNo = c.Code" & _
                      "   and a.acno between " & pFAcno & " and " & pTAcno & "  " & _
                      " and  c.Country =co.code(+) and c.Occupation =o.code(+)   and UPPER(o.langid) = 'EN-US' and UPPER(co.LangId) = 'EN-US' and NVL(a.Status,0) <> 9  and NVL(a.Authorised,0)  = 0  "
            Else
                ' Without pEndDate, both ends of the AccountFreez window come from the same value.
                ' The window is repeated in all four SQL Server parts. An account absent from
                ' ARFTRN still qualifies when its status is 10 and it has an AccountFreez row
                ' whose status is NULL or 0, with FreezDate inside the window. GetDateStringForSQL
                ' turns both bounds into quoted text, so pEndDate must convert to Date the same
                ' way pDate does.
                If pEndDate Is Nothing Then pEndDate = pDate
                ' This first part writes primary holders with relation A, taking the customer from
                ' a.Customernumber. It skips any account listed in JointNames or having a
                ' signatory whose status is not 9, so primary lines come only from accounts with
                ' neither. The account number is right-aligned in spaces, so 12345 becomes 15
                ' spaces then 12345, and the customer code is zero-padded to 10, so 77 becomes
                ' 0000000077. Blanks get defaults: address line one 'ZZ', state 'ZZ'
                ' (correspondence state falls back to residential), sex 'X', country code '00'.
                ' Both address countries are fixed to 'IN'.
                Str = "  select  Distinct IDENTITY(int, 1,1) AS Auto, z.* into  " & TempTable & " from ( " & _
                  "  select left(isnull('INP','') + space(3),3) +" & _
                   "     Right('00' + rtrim(ltrim(convert(char(2),'" & tMonth & "'))),2) +" & _
                   "    Right('0000' + rtrim(ltrim(convert(char(4),'" & tYear & "'))),4) +" & _
                   "    left (isnull('000001','') + space(6),6)  +" & _
                    "      left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) +" & _
                     "     Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +" & _
                     "    left (isnull(C.Name,'') + space(80),80)  +" & _
                     "      Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +" & _
                     "    left (isnull('A','') + space(1),1) +" & _
                     "      left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'')  +  ' ' + isnull(C.ResAddress3,'') + space(225),225) +" & _
                   "     left (isnull(C.ResCity,'') + space(50),50) +" & _
                     "      LEFT (isnull(S1.ResShortname,'ZZ') + space(2),2) +" & _
                   "   left (isnull(C.ResPin,'') + space(10),10) +" & _
                    "   left (isnull('IN','') + space(2),2) +" & _
                     "   left (isnull(C.OfficeAddress1, '') + ' '  + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +" & _
                     "      left (isnull(c.OffCity, '') + space(50),50) +" & _
                     "      LEFT (isnull(S2.CorShortname,isnull(S1.ResShortname,'ZZ')) + space(2),2) +" & _
                   "   left (isnull(C.Offpin,'') + space(10),10) +" & _
                    "    left (isnull('IN','') + space(2),2) +" & _
                   "   left (isnull(C.ResPhone1,'') + space(30),30) +" & _
                         "     left (isnull(c.CellPhone, '') + space(30),30) +" & _
                         "      left (isnull(c.ResFax,'') + space(30),30) +" & _
                         "     left (isnull(C.EmailId, '') + space(50),50) +" & _
                         "     left (isnull(C.PAN, '') + space(10),10) +" & _
                          "     left (isnull('', '') + space(30),30) +" & _
                     "    left (isnull(C.Sex,'X') + space(1),1) +" & _
                       "      Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +" & _
                      "   Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +  '-' +" & _
                       "   Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +" & _
                    "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'" & _
                    "     when Isnull(c.ElectroCard,'') <> '' Then 'B'" & _
                    "     When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +" & _
                    "     left (Isnull(case when Isnull(c.PassportNumber,'') <> '' then c.PassportNumber" & _
                     "     when Isnull(c.ElectroCard,'') <> '' Then c.ElectroCard" & _
                     "     When Isnull(c.pan,'') <> '' then c.pan  end, '')   + space(20),20) +" & _
                     "    left (isnull('','') + space(20),20) +" & _
                     "      left (isnull('','') + space(20),20) +" & _
                     "      Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +" & _
                     "      left (isnull('','') + space(80),80) +" & _
                     "      left (isnull(C.FatherName, '') + space(80),80) +" & _
                     "      left (isnull(O.Descr, '') + space(50),50)" & _
                     "       as  Col1" & _
                     "    From Accounts a left outer join (select acno from  ARFTRN Group by acno ) t on t.acno=a.acno" & _
                     "  left outer join Customer C on a.Customernumber = c.code" & _
                     "  left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'" & _
                     "   left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'" & _
                     "   left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code" & _
                     "  left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" & _
                     " where (t.acno = a.acno or a.acno in " & _
                     "(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(pDate) & "' and '" & GetDateStringForSQL(pEndDate) & "'  and isnull(b.status,0) = 0 ))  " & _
                     "and a.acno between " & pFAcno & " and " & pTAcno & "  and IsNull(a.Status,0) <> 9 " & _
                    " and IsNull(a.Authorised,0)  = 0   " & _
                     " and a.acno not in(select acno from jointnames) and a.acno not in(select acno from signatories where isnull(status,0) <> 9 ) "
                ' UNION ALL keeps rows from every part. DISTINCT only removes duplicates within
                ' one part, so a customer linked to an account in several roles gets one line per
                ' role.
                Str = Str & " union all   "
                ' Joint holders are written with relation A, like the primary holder. The name
                ' comes from JointNames and the details from the customer in j.CustNo. Rows with
                ' status 9 are skipped, and a.acno = j.acno leaves out accounts with no joint
                ' name.
                Str = Str & "  select Distinct left(isnull('INP','') + space(3),3) +" & _
                           "     Right('00' + rtrim(ltrim(convert(char(2),'" & tMonth & "'))),2) +" & _
                           "    Right('0000' + rtrim(ltrim(convert(char(4),'" & tYear & "'))),4) +" & _
                           "    left (isnull('000001','') + space(6),6)  +" & _
                           "      left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) +" & _
                           "     Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +" & _
                           "    left (isnull(j.Name,'') + space(80),80)  +" & _
                           "      Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +" & _
                           "    left (isnull('A','') + space(1),1) +" & _
                           "      left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'')  +  ' ' + isnull(C.ResAddress3,'') + space(225),225) +" & _
                         "     left (isnull(C.ResCity,'') + space(50),50) +" & _
                     "      LEFT (isnull(S1.ResShortname,'ZZ') + space(2),2) +" & _
                   "   left (isnull(C.ResPin,'') + space(10),10) +" & _
                    "   left (isnull('IN','') + space(2),2) +" & _
                   "   left (isnull(C.OfficeAddress1, '') + ' '  + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +" & _
                     "      left (isnull(c.OffCity, '') + space(50),50) +" & _
                     "      LEFT (isnull(S2.CorShortname,isnull(S1.ResShortname,'ZZ')) + space(2),2) +" & _
                   "   left (isnull(C.Offpin,'') + space(10),10) +" & _
                   "    left (isnull('IN','') + space(2),2) +" & _
                   "   left (isnull(C.ResPhone1,'') + space(30),30) +" & _
                         "     left (isnull(c.CellPhone, '') + space(30),30) +" & _
                         "      left (isnull(c.ResFax,'') + space(30),30) +" & _
                         "     left (isnull(C.EmailId, '') + space(50),50) +" & _
                         "     left (isnull(C.PAN, '') + space(10),10) +" & _
                         "     left (isnull('', '') + space(30),30) +" & _
                     "    left (isnull(C.Sex,'X') + space(1),1) +" & _
                       "      Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +" & _
                     "   Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) + '-' +" & _
                     "    Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +" & _
                    "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'" & _
                    "     when Isnull(c.ElectroCard,'') <> '' Then 'B'" & _
                    "     When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +" & _
                    "     left (Isnull(case when Isnull(c.PassportNumber,'') <> '' then c.PassportNumber" & _
                     "     when Isnull(c.ElectroCard,'') <> '' Then c.ElectroCard" & _
                     "     When Isnull(c.pan,'') <> '' then c.pan  end, '')   + space(20),20) +" & _
                     "    left (isnull('','') + space(20),20) +" & _
                     "      left (isnull('','') + space(20),20) +" & _
                     "      Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +" & _
                     "      left (isnull('','') + space(80),80) +" & _
                     "      left (isnull(C.FatherName, '') + space(80),80) +" & _
                     "      left (isnull(O.Descr, '') + space(50),50)" & _
                     "       as  Col1" & _
                     "   From Accounts a left outer join (select acno from  ARFTRN Group by acno ) t on t.acno=a.acno" & _
                     "   left outer join JointNames j  on a.acno = j.acno  and isnull(j.status,0) <> 9" & _
                     "  left outer join Customer C on j.CustNo = c.code" & _
                     "  left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'" & _
                     "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'" & _
                     "  left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code" & _
                     "  left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" & _
                     " where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(pDate) & "' and '" & GetDateStringForSQL(pEndDate) & "'  and isnull(b.status,0) = 0 )) " & _
                     "and a.acno between " & pFAcno & " and " & pTAcno & "   and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0) " & _
                      " = 0  "

                ' As above, rows from the introducer and signatory parts are appended and not
                ' merged with earlier rows.
                Str = Str & " union all   "
                ' This part has two sections. Introducer rows, with relation D, take their
                ' accounts from CBSTRN and match on Introducer.IntroducedByAcno. Signatory rows,
                ' with relation B, take the name and customer number from the signatories row,
                ' skip rows with status 9, and take the address and other details from the
                ' account's own customer.
                Str = Str & "  select Distinct left(isnull('INP','') + space(3),3) +" & _
"     Right('00' + rtrim(ltrim(convert(char(2),'" & tMonth & "'))),2) +" & _
"    Right('0000' + rtrim(ltrim(convert(char(4),'" & tYear & "'))),4) +" & _
"    left (isnull('000001','') + space(6),6)  +" & _
"      left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) +" & _
"     Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +" & _
"    left (isnull(j.Name,'') + space(80),80)  +" & _
"      Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +" & _
"    left (isnull('D','') + space(1),1) +" & _
"      left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'')  +  ' ' + isnull(C.ResAddress3,'') + space(225),225) +" & _
"     left (isnull(C.ResCity,'') + space(50),50) +" & _
     "      LEFT (isnull(S1.ResShortname,'ZZ') + space(2),2) +" & _
   "   left (isnull(C.ResPin,'') + space(10),10) +" & _
    "   left (isnull('IN','') + space(2),2) +" & _
   "   left (isnull(C.OfficeAddress1, '') + ' '  + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +" & _
     "      left (isnull(c.OffCity, '') + space(50),50) +" & _
     "      LEFT (isnull(S2.CorShortname,isnull(S1.ResShortname,'ZZ')) + space(2),2) +" & _
   "   left (isnull(C.Offpin,'') + space(10),10) +" & _
    "    left (isnull('IN','') + space(2),2) +" & _
"   left (isnull(C.ResPhone1,'') + space(30),30) +" & _
"     left (isnull(c.CellPhone, '') + space(30),30) +" & _
"      left (isnull(c.ResFax,'') + space(30),30) +" & _
"     left (isnull(C.EmailId, '') + space(50),50) +" & _
"     left (isnull(C.PAN, '') + space(10),10) +" & _
"     left (isnull('', '') + space(30),30) +" & _
"    left (isnull(C.Sex,'X') + space(1),1) +" & _
"      Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +" & _
"   Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) + '-' +" & _
"    Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +" & _
"    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'" & _
"     when Isnull(c.ElectroCard,'') <> '' Then 'B'" & _
"     When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +" & _
"     left (Isnull(case when Isnull(c.PassportNumber,'') <> '' then c.PassportNumber" & _
"     when Isnull(c.ElectroCard,'') <> '' Then c.ElectroCard" & _
"     When Isnull(c.pan,'') <> '' then c.pan  end, '')   + space(20),20) +" & _
"    left (isnull('','') + space(20),20) +" & _
"      left (isnull('','') + space(20),20) +" & _
"      Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +" & _
"      left (isnull('','') + space(80),80) +" & _
"      left (isnull(C.FatherName, '') + space(80),80) +" & _
"      left (isnull(O.Descr, '') + space(50),50)" & _
"       as  Col1" & _
"    From Accounts a ," & _
"(select acno from  CBSTRN Group by acno )t" & _
"   left outer join Introducer j  on t.acno = j.acno" & _
"   ,Customer C" & _
"    left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'" & _
"    left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'" & _
"   left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code" & _
"  left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" & _
" where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(pDate) & "' and '" & GetDateStringForSQL(pEndDate) & "'  and isnull(b.status,0) = 0 )) " & _
    "and a.acno between " & pFAcno & " and " & pTAcno & "    and a.acno=j.IntroducedByAcno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0   " & _
    "union all   " & _
     "select Distinct left(isnull('INP','') + space(3),3) +" & _
     "     Right('00' + rtrim(ltrim(convert(char(2),'" & tMonth & "'))),2) +" & _
     "    Right('0000' + rtrim(ltrim(convert(char(4),'" & tYear & "'))),4) +" & _
     "    left (isnull('000001','') + space(6),6)  +" & _
     "      left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) +" & _
     "     Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +" & _
     "    left (isnull(J.Name,'') + space(80),80)  +" & _
     "      Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(j.custno,0)))),10) +" & _
"    left (isnull('B','') + space(1),1) +" & _
"      left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'')  +  ' ' + isnull(C.ResAddress3,'') + space(225),225) +" & _
"     left (isnull(C.ResCity,'') + space(50),50) +" & _
     "      LEFT (isnull(S1.ResShortname,'ZZ') + space(2),2) +" & _
   "   left (isnull(C.ResPin,'') + space(10),10) +" & _
    "   left (isnull('IN','') + space(2),2) +" & _
   "   left (isnull(C.OfficeAddress1, '') + ' '  + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +" & _
     "      left (isnull(c.OffCity, '') + space(50),50) +" & _
     "      LEFT (isnull(S2.CorShortname,isnull(S1.ResShortname,'ZZ')) + space(2),2) +" & _
   "   left (isnull(C.Offpin,'') + space(10),10) +" & _
    "    left (isnull('IN','') + space(2),2) +" & _
"   left (isnull(C.ResPhone1,'') + space(30),30) +" & _
"     left (isnull(c.CellPhone, '') + space(30),30) +" & _
"      left (isnull(c.ResFax,'') + space(30),30) +" & _
"     left (isnull(C.EmailId, '') + space(50),50) +" & _
"     left (isnull(C.PAN, '') + space(10),10) +" & _
"     left (isnull('', '') + space(30),30) +" & _
"    left (isnull(C.Sex,'X') + space(1),1) +" & _
"      Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +" & _
"    Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) + '-' +" & _
"    Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +" & _
"    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'" & _
"     when Isnull(c.ElectroCard,'') <> '' Then 'B'" & _
"     When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +" & _
"     left (Isnull(case when Isnull(c.PassportNumber,'') <> '' then c.PassportNumber" & _
"     when Isnull(c.ElectroCard,'') <> '' Then c.ElectroCard" & _
"     When Isnull(c.pan,'') <> '' then c.pan  end, '')   + space(20),20) +" & _
"    left (isnull('','') + space(20),20) +" & _
"      left (isnull('','') + space(20),20) +" & _
"      Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +" & _
"      left (isnull('','') + space(80),80) +" & _
"      left (isnull(C.FatherName, '') + space(80),80) +" & _
"      left (isnull(O.Descr, '') + space(50),50)" & _
"       as  Col1" & _
"    From Accounts a left outer join (select acno from  ARFTRN Group by acno ) t on t.acno=a.acno" & _
"    left outer join signatories j  on a.acno = j.acno  and isnull(j.status,0) <> 9" & _
"   ,Customer C" & _
"    left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'" & _
"    left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'" & _
"   left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code" & _
"  left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" & _
    "  where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(pDate) & "' and '" & GetDateStringForSQL(pEndDate) & "'  and isnull(b.status,0) = 0 ) )  " & _
    "and c.code = a.customernumber and a.acno between " & pFAcno & " and " & pTAcno & "   and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  ) z "

            End If
            ' The work table has to be complete before the CSV query and the final select, which
            ' both read from it.
            ExecuteQuery(Str, True, 180)

            ' Neither output select has an ORDER BY, so lines arrive in whatever order the
            ' database reads ARFINP. The Auto value written into each line is what matches it to
            ' the CSV row with the same LineNumber. Each substr or substring here must stay in
            ' step with its own build statement. The SQL Server record ends at position 1188,
            ' which a substring starting at 16 and running 1187 characters fully covers.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle output keeps positions 1-9 (INP, month, year) and replaces the file code
                ' at 10-15 with Auto, zero-padded to six digits. For example, Auto 42 gives
                ' 000042. Everything from position 16 onward is unchanged.
                Str = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )     || substr(col1,16,1016) from " & TempTable & " "
            Else

                ' SQL Server output drops positions 1-15. In their place it writes Auto
                ' right-aligned in 6 spaces and the value 1 right-aligned in 8 spaces. For
                ' example, Auto 42 gives "    42       1". The rest of the row, from position 16
                ' onward, follows unchanged.
                Str = " select Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) +Right(space(8) + rtrim(ltrim(convert(char(8),1))),8)   + substring(col1,16,1187) from " & TempTable
            End If

            ' DBType is tested a third time and has to agree with the branch that built ARFINP,
            ' because the Oracle and SQL Server offsets point at different fields. mReportSrNo is
            ' placed inside quotes, so csvRepSrNo is text; left at its default it reads '0'. dtCSV
            ' is ByRef, so the caller's variable is replaced with the new table. When the argument
            ' is omitted, the table is still built and then discarded. Like the output select,
            ' this query has no ORDER BY.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Offsets here are for the Oracle record. Up to csvGender they follow the layout
                ' built above, for example csvAcNo at 23-42 and csvBdate at 264-271. LineNumber is
                ' Auto, the same number written into the output line. csvRepSrNo is mReportSrNo,
                ' repeated on every row.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " & _
                                      " substr(col1,4,2) as cstMonth, " & _
                                      " substr(col1,6,4) as csvYear, " & _
                                      " Auto as LineNumber, '" & mReportSrNo & "' as csvRepSrNo, " & _
                                      " substr(col1,10,6) as csvFileCode, " & _
                                      " substr(col1,16,7) as csvBSRCode, " & _
                                      " substr(col1,23,20) as csvAcNo, " & _
                                      " substr(col1,43,1) as csvRelation, " & _
                                      " substr(col1,44,80) as csvAcName, " & _
                                      " substr(col1,124,10) as csvCustNo, " & _
                                      " substr(col1,134,80) as csvFatherName, " & _
                                      " substr(col1,214,50) as csvOccupation, " & _
                                      " substr(col1,264,8) as csvBdate, " & _
                                      " substr(col1,272,1) as csvGender, " & _
                                      " substr(col1,273,2) as csvNationality, " & _
                                      " substr(col1,275,1) as csvIdType, " & _
                                      " substr(col1,276,10) as csvIdNumber , " & _
                                      " substr(col1,286,20) as csvAuthority , " & _
                                      " substr(col1,306,20) as csvPlace , " & _
                                      " substr(col1,326,10) as csvPan , " & _
                                      " substr(col1,336,45) as csvAdd1 , " & _
                                      " substr(col1,381,45) as csvAdd2 , " & _
                                      " substr(col1,426,45) as csvAdd3 , " & _
                                      " substr(col1,471,45) as csvAdd4 , " & _
                                      " substr(col1,516,45) as csvAdd5 , " & _
                                      " substr(col1,561,6) as csvPin , " & _
                                      " substr(col1,567,30) as csvPhone , " & _
                                      " substr(col1,597,30) as csvCell , " & _
                                      " substr(col1,627,50) as csvEmail , " & _
                                      " substr(col1,677,80) as csvPlaceOfWork , " & _
                                      " substr(col1,757,45) as csvSecAdd1 , " & _
                                      " substr(col1,802,45) as csvSecAdd2 , " & _
                                      " substr(col1,847,45) as csvSecAdd3 , " & _
                                      " substr(col1,937,45) as csvSecAdd4 , " & _
                                      " substr(col1,982,45) as csvSecAdd5 , " & _
                                      " substr(col1,1027,6) as csvSecPin , " & _
                                      " substr(col1,1033,30) as csvSecPhone  " & _
                                      " from ARFINP ", "", True)


            Else
                ' A missing CTRCSVTYPE key becomes an empty string through & "" and takes the Else
                ' branch. Both branches read the same positions, so a change to the SQL Server
                ' layout has to be made in both.
                If (System.Configuration.ConfigurationManager.AppSettings.Item("CTRCSVTYPE") & "").ToUpper = "2" Then

                    ' Offsets follow the SQL Server layout built above. For example, csvAcNo is
                    ' 36-55 and csvOccupation is 1139-1188. LineNumber is Auto, so each CSV row
                    ' matches the fixed-width line with the same number.
                    dtCSV = OpenDataTable(" select Auto as LineNumber, '" & mReportSrNo & "' as csvRepSrNo, " & _
                " substring(col1,16,20) as csvBSRCode, " & _
                " substring(col1,36,20) as csvAcNo, " & _
                " substring(col1,56,80) as csvAcName, " & _
                " substring(col1,136,10) as csvCustNo, " & _
                " substring(col1,146,1) as csvRelation, " & _
                " substring(col1,147,225) as csvResAdd, substring(col1,372,50) as csvResCity, substring(col1,422,2) as csvResState, substring(col1,424,10) as csvResPin , substring(col1,434,2) as csvResCountry, " & _
                " substring(col1,436,225) as csvCorrAdd, substring(col1,661,50) as csvCorrCity, substring(col1,711,2) as csvCorrState, substring(col1,713,10) as csvCorrPin , substring(col1,723,2) as csvcorrCountry, " & _
                " substring(col1,725,30) as csvPhone , " & _
                " substring(col1,755,30) as csvCell , " & _
                " substring(col1,785,30) as csvFax , " & _
                " substring(col1,815,50) as csvEmail , " & _
                " substring(col1,865,10) as csvPan , " & _
                " substring(col1,875,30) as csvUIN , " & _
                " substring(col1,905,1) as csvGender, " & _
                " substring(col1,906,10) as csvBdate, " & _
                " substring(col1,916,1) as csvIdType, substring(col1,917,20) as csvIdNumber , " & _
                " substring(col1,937,20) as csvAuthority , substring(col1,957,20) as csvPlace , " & _
                " substring(col1,977,2) as csvNationality,  substring(col1,979,80) as csvPlaceOfWork ,  " & _
                " substring(col1,1059,80) as csvFather, " & _
                " substring(col1,1139,50) as csvOccupation" & _
                " from ARFINP  ", "", True)
                Else
                    ' Here csvBdate is ten characters in YYYY-MM-DD form, unlike the
                    ' eight-character DDMMYYYY Oracle field. A NULL birth date becomes '', which
                    ' SQL Server converts to its base date, so the field is never blank. csvResAdd
                    ' and csvCorrAdd each hold three address lines joined by single spaces, so
                    ' 'X', NULL and 'Y' give 'X  Y' then padding. csvIdType is A, B or C for the
                    ' first non-empty passport, ElectroCard or PAN, otherwise Z, and csvIdNumber
                    ' holds that document. Here empty text means absent, where Oracle uses '0'.
                    dtCSV = OpenDataTable(" select Auto as LineNumber, '" & mReportSrNo & "' as csvRepSrNo, " & _
                                             " substring(col1,16,20) as csvBSRCode, " & _
                                             " substring(col1,36,20) as csvAcNo, " & _
                                             " substring(col1,56,80) as csvAcName, " & _
                                             " substring(col1,136,10) as csvCustNo, " & _
                                             " substring(col1,146,1) as csvRelation, " & _
                                             " substring(col1,147,225) as csvResAdd, substring(col1,372,50) as csvResCity, substring(col1,422,2) as csvResState, substring(col1,424,10) as csvResPin , substring(col1,434,2) as csvResCountry, " & _
                                             " substring(col1,436,225) as csvCorrAdd, substring(col1,661,50) as csvCorrCity, substring(col1,711,2) as csvCorrState, substring(col1,713,10) as csvCorrPin , substring(col1,723,2) as csvcorrCountry, " & _
                                             " substring(col1,725,30) as csvPhone , " & _
                                             " substring(col1,755,30) as csvCell , " & _
                                             " substring(col1,785,30) as csvFax , " & _
                                             " substring(col1,815,50) as csvEmail , " & _
                                             " substring(col1,865,10) as csvPan , " & _
                                             " substring(col1,875,30) as csvUIN , " & _
                                             " substring(col1,905,1) as csvGender, " & _
                                             " substring(col1,906,10) as csvBdate, " & _
                                             " substring(col1,916,1) as csvIdType, substring(col1,917,20) as csvIdNumber , " & _
                                             " substring(col1,937,20) as csvAuthority , substring(col1,957,20) as csvPlace , " & _
                                             " substring(col1,977,2) as csvNationality,  substring(col1,979,80) as csvPlaceOfWork ,  " & _
                                            " substring(col1,1059,80) as csvFather, " & _
                                            " substring(col1,1139,50) as csvOccupation" & _
                                            " from ARFINP  ", "", True)
                End If

            End If

            ' Returns the finished lines. dtCSV has already been filled from the same table, so
            ' both share the same Auto numbers.
            Return OpenDataTable(Str, "", True)

        Catch ex As Exception
            ' Every failure, including SQL errors from the generated statements, is re-raised
            ' through LANVOVEXError with the function name and gModuleName.
            Throw LANVOVEXError(ex, "GetCBSINPNEW", gModuleName, True)
        Finally
        End Try

    End Function

#End Region

End Class
