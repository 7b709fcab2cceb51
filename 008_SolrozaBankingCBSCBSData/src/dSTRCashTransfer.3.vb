' Fills the work table CBSINP with one fixed-width text record per person tied to an account in a
' given number range, then reads that table back twice: once as whole lines and once cut into
' named CSV columns. GetCBSINP takes the report month and year from pDate, clears CBSINP, and
' builds one create-and-fill statement whose shape depends on DBType, then runs it. It then
' prepares the line query, fills the by-reference dtCSV and returns the line query's result last.
' Both reads need the build to have run first and need TempTable to name CBSINP.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Functions.Utils
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dSTRCashTransfer
    Inherits clsCommon


    ''' <summary>
    ''' Builds the customer records for accounts numbered from pFAcno to pTAcno, both ends
    ''' included, into the work table CBSINP. It returns one fixed-width line per record and
    ''' sets dtCSV to the same records split into named columns. pDate sets the report month and
    ''' year and, with pEndDate, the freeze window; pEndDate also gives the CSV date.
    ''' </summary>
    Public Function GetCBSINP(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal pEndDate As Object = Nothing) As DataTable
        ' Every step below sits in one Try, so a failure anywhere leaves through the Catch at the
        ' end. That includes splitting the month text, building the table and the last read. The
        ' Finally block is empty and does no cleanup, so CBSINP stays in whatever state the
        ' failing step left it.
        Try
            ' Holds the combined year-and-month text from GetMonYearForDate. It is used only to
            ' feed the Split below.
            Dim lMonYear As String
            ' This is declared as Object rather than a string array, so the indexing below is
            ' resolved at run time. Split returns a String array, so each element read from it is
            ' a string.
            Dim monthYear As Object
            ' This is the month part as returned, which may be a single digit. Both SQL variants
            ' pad it on the left with zeros to two characters, so a month of 4 ends up as 04 in
            ' positions 4-5 of every record.
            Dim MonStr As String
            ' This is the year part. It is padded on the left with zeros to four characters and
            ' placed in positions 6-9 of every record.
            Dim YearStr As String
            ' This variable holds two different statements in turn. First it holds the statement
            ' that creates and fills CBSINP. After ExecuteQuery it is reassigned to the line query
            ' that the method returns at the end, so anything that needs the build text must run
            ' before that reassignment.
            Dim sqlstr As String
            ' chkDate is computed for every database type, but only the two SQL Server CSV layouts
            ' put it into a column. Because CDate runs here, before the table is touched, a
            ' pEndDate that cannot be converted to a date stops the method before CBSINP is
            ' dropped.
            Dim chkDate As String

            ' GetMonYearForDate returns the year first and the month second, separated by "|".
            ' The two indexes below depend on that order.
            lMonYear = GetMonYearForDate(pDate)
            ' If the text has no "|", Split returns a one-element array, and reading element 1
            ' below raises an index error that the Catch turns into the method's exception. If
            ' there are extra separators, they are ignored, because only the first two elements
            ' are read.
            monthYear = Split(lMonYear, "|")
            YearStr = monthYear(0)
            MonStr = monthYear(1)
            ' Two-digit day, two-digit month, four-digit year with no separators. It goes into
            ' the cstDate column of the SQL Server CSV layouts.
            chkDate = CDate(pEndDate).ToString("ddMMyyyy")
            ' The CSV queries below name CBSINP directly rather than TempTable, so both must
            ' stay the same name. The table is dropped and rebuilt on every call, so nothing
            ' from an earlier run carries over.
            TempTable = "CBSINP"
            ' The target must not exist when the build statement runs. Both CREATE TABLE ... AS
            ' SELECT and SELECT ... INTO fail when the named table is already there, so a CBSINP
            ' left from an earlier or interrupted run would stop the whole method at ExecuteQuery.
            ' TempTable is set just before this call so that the drop and the build name the same
            ' table.
            DeleteDummyTable(TempTable)
            ' Oracle builds the table with CREATE TABLE AS SELECT and numbers rows with
            ' Rownum. Its one query takes only accounts that appear in CBSTRN and have
            ' JointNames rows, and it pads each field inline. SQL Server uses SELECT INTO with
            ' IDENTITY and a union of several record kinds.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Text fields are fitted with substr(value || rpad(' ',n,' '),1,n): n spaces are
                ' appended and the first n characters kept. A 3-character value gains n-3 trailing
                ' spaces, and a longer one is cut at n. Oracle treats a null in || as empty, so a
                ' null text field becomes n spaces without NVL. Numbers are zero-filled by keeping
                ' the last n characters of a space-plus-zeros prefix joined to the trimmed value,
                ' so account 123 becomes 17 zeros then 123. The ID type is A, B or C for the first
                ' of passport, ElectroCard or PAN that is neither null nor '0', and Z otherwise.
                sqlstr = "    Create Table " + TempTable + " as select cast(Rownum as Number(10)) AS Auto, " + _
                "  'INP' || " + _
                "  '" & Right("00" + MonStr, 2) & "' || " + _
                "  " & Right("0000" & YearStr, 4) & " || " + _
                "  '000001' || " + _
                "  substr((select nvl(BsrCode,' ') from Branchmaster where code = a.branchcode) || rpad(' ',7,' '),1,7) || " + _
                "  substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " + _
                "  'A' || " + _
                "  substr(C.Name || rpad(' ',80,' '),1,80) || " + _
                "  substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))))-9 ) || " + _
                "  substr(C.FatherName || rpad(' ',80,' '),1,80) || " + _
                "  substr(O.Descr || rpad(' ',50,' '),1,50) || " + _
                "  to_char(c.BirthDate,'DD') || " + _
                "   to_char(c.BirthDate,'MM') || " + _
                "   to_char(c.BirthDate,'YYYY') || " + _
                "  substr(C.Sex || rpad(' ',1,' '),1,1) || " + _
                "  substr(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))), length(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))))-1 ) ||  " + _
                " NVL(case when NVL(c.PassportNumber,'0') <> '0' then 'A' " + _
                "    when NVL(c.ElectroCard,'0') <> '0' Then 'B' " + _
                "   When NVL(c.pan,'0') <> '0' then 'C' end, 'Z')  || " + _
                "  substr(' ' || rpad(' ',20,' '),1,20) || " + _
                "  substr(' ' || rpad(' ',20,' '),1,20) || " + _
                "  substr(' ' || rpad(' ',20,' '),1,20) || " + _
                "  substr(C.Pan || rpad(' ',10,' '),1,10) || " + _
                "  substr(C.ResAddress1 || rpad(' ',45,' '),1,45) || " + _
                "  substr(C.ResAddress2 || rpad(' ',45,' '),1,45) || " + _
                "   substr(C.ResAddress3 || rpad(' ',45,' '),1,45) || " + _
                "  substr(C.ResCity || rpad(' ',45,' '),1,45) || " + _
                "  substr(' ' || rpad(' ',45,' '),1,45) || " + _
                "  substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) || " + _
                "  substr(C.ResPhone1 || rpad(' ',30,' '),1,30) || " + _
                "  substr(C.CellPhone || rpad(' ',30,' '),1,30) || " + _
                "  substr(C.EmailId || rpad(' ',50,' '),1,50) || " + _
                "  substr(C.OffCity || rpad(' ',80,' '),1,80) || " + _
                "  substr(C.OfficeAddress1 || rpad(' ',45,' '),1,45) || " + _
                "  substr(C.OfficeAddress2 || rpad(' ',45,' '),1,45) || " + _
                "   substr(C.OfficeAddress3 || rpad(' ',45,' '),1,45) || " + _
                "  substr(C.OffCity || rpad(' ',45,' '),1,45) || " + _
                "  substr(' ' || rpad(' ',45,' '),1,45) || " + _
                "  substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))))-5 ) || " + _
                "  substr(C.OffPhone2 || rpad(' ',30,' '),1,30) as  Col1  " + _
                " From (select acno from  CBSTRN Group by acno )t, Customer C,Accounts a, Occupation O,Country co ,JointNames j  " + _
                "   where t.acno = a.acno and t.acno = j.acno and a.acno = j.acno  " + _
                " and j.CustNo = c.Code  " + _
                " and a.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + "  " + _
                " and  c.Country =co.code(+) and c.Occupation =o.code(+)  " + _
                " and UPPER(o.langid) = 'EN-US' and UPPER(co.LangId) = 'EN-US' and NVL(a.Status,0) <> 9  and NVL(a.Authorised,0)  = 0  "
            Else
                ' Primary holders, relation A. An account qualifies if it has CBSTRN rows or,
                ' through the subquery, has status 10 and a status-0 freeze record dated from
                ' pDate to pEndDate. This block leaves out accounts with any JointNames row,
                ' whatever its status, and accounts with any signatory not at status 9. A null
                ' Status or Authorised counts as 0. Text fields use left(isnull(value,'') +
                ' space(n), n) to pad or cut to n. A null BirthDate becomes '', which converts to
                ' 1 January 1900, so the date reads 01011900. IDENTITY numbers the union's rows
                ' from 1 as Auto.
                sqlstr = "  select  Distinct IDENTITY(int, 1,1) AS Auto, z.* into  " + TempTable + " from (  " + _
                " select left(isnull('INP','') + space(3),3) +  " + _
                "   Right('00' + rtrim(ltrim(convert(char(2),'" + MonStr + "'))),2) +   " + _
                "   Right('0000' + rtrim(ltrim(convert(char(4),'" + YearStr + "'))),4) +   " + _
                "   left (isnull('000001','') + space(6),6)  + " + _
                "     left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) +  " + _
                "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) +   " + _
                "  left (isnull('A','') + space(1),1) +  " + _
                "  left (isnull(C.Name,'') + space(80),80)  + " + _
                "   Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " + _
                "  left (isnull(C.FatherName, '') + space(80),80) +  " + _
                "  left (isnull(O.Descr, '') + space(50),50) +  " + _
                "  Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " + _
                "  Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +   " + _
                "  Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) +   " + _
                "  left (isnull(C.Sex,'') + space(1),1) +  " + _
                "  Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +  " + _
                "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " + _
                "    when Isnull(c.ElectroCard,'') <> '' Then 'B' " + _
                "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " + _
                " left (isnull('', '') + space(10),10) + " + _
                "  left (isnull('','') + space(20),20) +  " + _
                "  left (isnull('','') + space(20),20) +  " + _
                "  left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " + _
                "  left (isnull(C.ResAddress1, '') + space(45),45) +  " + _
                "  left (isnull(C.ResAddress2,'') + space(45),45) +  " + _
                "  left (isnull(C.ResAddress3,'') + space(45),45) +  " + _
                " left (isnull(C.ResCity,'') + space(45),45) +  " + _
                "  left (isnull('','') + space(45),45) +  " + _
                "  left (isnull(C.ResPin,'') + space(6),6) + " + _
                "  left (isnull(C.ResPhone1,'') + space(30),30) + " + _
                " left (isnull(c.CellPhone, '') + space(30),30) +  " + _
                "  left (isnull(C.EmailId, '') + space(50),50) + " + _
                " left (isnull(c.OffCity, '') + space(80),80) +  " + _
                "  left (isnull(C.OfficeAddress1, '') + space(45),45) + " + _
                " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " + _
                "  left (isnull(C.OfficeAddress3, '') + space(45),45) +  " + _
                "  left (isnull(C.OffCity, '') + space(45),45) + " + _
                " left (isnull('', '') + space(45),45) + " + _
                " left (isnull(C.Offpin,'') + space(6),6) + " + _
                "  left (isnull(C.OffPhone2, '') + space(30),30) as  Col1   " + _
                " From Accounts a left outer join (select acno from  CBSTRN Group by acno ) t on" + _
                " t.acno=a.acno " + _
                " left outer join Customer C on a.Customernumber = c.code " + _
                " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " + _
                "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " + _
                "  where (t.acno = a.acno or a.acno in (select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" + GetDateStringForSQL(pDate) + "' and '" + GetDateStringForSQL(pEndDate) + "'  and isnull(b.status,0) = 0 )) and a.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + " " + _
                " and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  " + _
                "  and a.acno not in(select acno from jointnames) and a.acno not in(select acno from signatories where isnull(status,0) <> 9  ) "
                ' Joint holders, also relation A. The name comes from the JointNames row, and
                ' the other details come from the customer linked by CustNo. Only JointNames
                ' rows whose status is not 9 join. Because the WHERE clause requires a.acno =
                ' j.acno, accounts without a matching joint row drop out despite the outer
                ' join. The string ends in "union all", so whichever signatory block follows
                ' must begin with a select.
                sqlstr = sqlstr & " union all  " & _
                " select Distinct left(isnull('INP','') + space(3),3) +  " + _
                "   Right('00' + rtrim(ltrim(convert(char(2),'" + MonStr + "'))),2) +   " + _
                "   Right('0000' + rtrim(ltrim(convert(char(4),'" + YearStr + "'))),4) +   " + _
                "   left (isnull('000001','') + space(6),6)  + " + _
                "     left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) +  " + _
                "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) +   " + _
                "  left (isnull('A','') + space(1),1) +  " + _
                "   left (isnull(j.Name,'') + space(80),80)  + " + _
                "   Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " + _
                "  left (isnull(C.FatherName, '') + space(80),80) +  " + _
                "  left (isnull(O.Descr, '') + space(50),50) +  " + _
                "  Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " + _
                "  Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +   " + _
                "  Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) +   " + _
                "  left (isnull(C.Sex,'') + space(1),1) +  " + _
                "  Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +  " + _
                "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " + _
                "    when Isnull(c.ElectroCard,'') <> '' Then 'B' " + _
                "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " + _
                " left (isnull('', '') + space(10),10) + " + _
                "  left (isnull('','') + space(20),20) +  " + _
                "  left (isnull('','') + space(20),20) +  " + _
                "  left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " + _
                "  left (isnull(C.ResAddress1, '') + space(45),45) +  " + _
                "  left (isnull(C.ResAddress2,'') + space(45),45) +  " + _
                "  left (isnull(C.ResAddress3,'') + space(45),45) +  " + _
                " left (isnull(C.ResCity,'') + space(45),45) +  " + _
                "  left (isnull('','') + space(45),45) +  " + _
                "  left (isnull(C.ResPin,'') + space(6),6) + " + _
                "  left (isnull(C.ResPhone1,'') + space(30),30) + " + _
                " left (isnull(c.CellPhone, '') + space(30),30) +  " + _
                "  left (isnull(C.EmailId, '') + space(50),50) + " + _
                " left (isnull(c.OffCity, '') + space(80),80) +  " + _
                "  left (isnull(C.OfficeAddress1, '') + space(45),45) + " + _
                " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " + _
                "  left (isnull(C.OfficeAddress3, '') + space(45),45) +  " + _
                "  left (isnull(C.OffCity, '') + space(45),45) + " + _
                " left (isnull('', '') + space(45),45) + " + _
                " left (isnull(C.Offpin,'') + space(6),6) + " + _
                "  left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " + _
                " From Accounts a left outer join (select acno from  CBSTRN Group by acno ) t on" + _
                " t.acno=a.acno  " + _
                " left outer join JointNames j  on a.acno = j.acno  and isnull(j.status,0) <> 9  " + _
                " left outer join Customer C on j.CustNo = c.code " + _
                " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " + _
                "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " + _
                " where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" + GetDateStringForSQL(pDate) + "' and '" + GetDateStringForSQL(pEndDate) + "'  and isnull(b.status,0) = 0 )) and a.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + "   and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0   union all "
                ' The IsSigWithCust bank parameter picks the source of signatory details. When
                ' it is true, the signatory's own customer record is used. Otherwise the
                ' account holder's record is used, with only the name taken from the signatory
                ' row.
                Dim lobj As New dBankParameters
                ' Either branch must start with select and must not end in union all. The joint
                ' block before it ends in union all, and the introducer block after it opens with
                ' its own. When the flag is true, csvCustNo and the personal fields describe the
                ' signatory. When it is false, they describe the account holder, so two
                ' signatories on one account give two B records that differ only in name. DISTINCT
                ' merges those two records if the names also match.
                If lobj.IsSigWithCust = True Then
                    ' Signatories, relation B. Customer details and the PAN come from the
                    ' signatory's own customer code (j.CustNo). This variant does not filter
                    ' signatories on status.
                    sqlstr = sqlstr & " select Distinct left(isnull('INP','') + space(3),3) +  " + _
                    "   Right('00' + rtrim(ltrim(convert(char(2),'" + MonStr + "'))),2) +   " + _
                    "   Right('0000' + rtrim(ltrim(convert(char(4),'" + YearStr + "'))),4) +   " + _
                    "   left (isnull('000001','') + space(6),6)  + " + _
                    "     left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) +  " + _
                    "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) +   " + _
                    "  left (isnull('B','') + space(1),1) +  " + _
                    "  left (isnull(J.Name,'') + space(80),80)  + " + _
                    "   Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " + _
                    "  left (isnull(C.FatherName, '') + space(80),80) +  " + _
                    "  left (isnull(O.Descr, '') + space(50),50) +  " + _
                    "  Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " + _
                    "  Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +   " + _
                    "  Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) +   " + _
                    "  left (isnull(C.Sex,'') + space(1),1) +  " + _
                    "  Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +  " + _
                    "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " + _
                    "    when Isnull(c.ElectroCard,'') <> '' Then 'B' " + _
                    "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " + _
                    " left (isnull('', '') + space(10),10) + " + _
                    "  left (isnull('','') + space(20),20) +  " + _
                    "  left (isnull('','') + space(20),20) +  " + _
                    "  left((isnull(c.pan,'')) + space(10),10) +  " + _
                    "  left (isnull(C.ResAddress1, '') + space(45),45) +  " + _
                    "  left (isnull(C.ResAddress2,'') + space(45),45) +  " + _
                    "  left (isnull(C.ResAddress3,'') + space(45),45) +  " + _
                    " left (isnull(C.ResCity,'') + space(45),45) +  " + _
                    "  left (isnull('','') + space(45),45) +  " + _
                    "  left (isnull(C.ResPin,'') + space(6),6) + " + _
                    "  left (isnull(C.ResPhone1,'') + space(30),30) + " + _
                    " left (isnull(c.CellPhone, '') + space(30),30) +  " + _
                    "  left (isnull(C.EmailId, '') + space(50),50) + " + _
                    " left (isnull(c.OffCity, '') + space(80),80) +  " + _
                    "  left (isnull(C.OfficeAddress1, '') + space(45),45) + " + _
                    " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " + _
                    "  left (isnull(C.OfficeAddress3, '') + space(45),45) +  " + _
                    "  left (isnull(C.OffCity, '') + space(45),45) + " + _
                    " left (isnull('', '') + space(45),45) + " + _
                    " left (isnull(C.Offpin,'') + space(6),6) + " + _
                    "  left (isnull(C.OffPhone2, '') + space(30),30) as  Col1   " + _
                    " From Accounts a, (select acno from  CBSTRN Group by acno ) t,  " + _
                    "  signatories j,Customer C  " + _
                    " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " + _
                    "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " + _
                    "  where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" + GetDateStringForSQL(pDate) + "' and '" + GetDateStringForSQL(pEndDate) + "'  and isnull(b.status,0) = 0 )) and a.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + " " + _
                    " and j.CustNo = c.Code and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  "
                Else
                    ' Signatories, relation B, with only the name taken from the signatory
                    ' row. All other fields come from the account's primary customer, through
                    ' the condition c.code = a.customernumber below. Only signatory rows whose
                    ' status is not 9 join.
                    sqlstr = sqlstr & " select Distinct left(isnull('INP','') + space(3),3) +  " + _
                    "   Right('00' + rtrim(ltrim(convert(char(2),'" + MonStr + "'))),2) +   " + _
                    "   Right('0000' + rtrim(ltrim(convert(char(4),'" + YearStr + "'))),4) +   " + _
                    "   left (isnull('000001','') + space(6),6)  + " + _
                    "     left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) +  " + _
                    "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) +   " + _
                    "  left (isnull('B','') + space(1),1) +  " + _
                    "  left (isnull(J.Name,'') + space(80),80)  + " + _
                    "   Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " + _
                    "  left (isnull(C.FatherName, '') + space(80),80) +  " + _
                    "  left (isnull(O.Descr, '') + space(50),50) +  " + _
                    "  Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " + _
                    "  Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +   " + _
                    "  Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) +   " + _
                    "  left (isnull(C.Sex,'') + space(1),1) +  " + _
                    "  Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +  " + _
                    "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " + _
                    "    when Isnull(c.ElectroCard,'') <> '' Then 'B' " + _
                    "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " + _
                    " left (isnull('', '') + space(10),10) + " + _
                    "  left (isnull('','') + space(20),20) +  " + _
                    "  left (isnull('','') + space(20),20) +  " + _
                    "  left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " + _
                    "  left (isnull(C.ResAddress1, '') + space(45),45) +  " + _
                    "  left (isnull(C.ResAddress2,'') + space(45),45) +  " + _
                    "  left (isnull(C.ResAddress3,'') + space(45),45) +  " + _
                    " left (isnull(C.ResCity,'') + space(45),45) +  " + _
                    "  left (isnull('','') + space(45),45) +  " + _
                    "  left (isnull(C.ResPin,'') + space(6),6) + " + _
                    "  left (isnull(C.ResPhone1,'') + space(30),30) + " + _
                    " left (isnull(c.CellPhone, '') + space(30),30) +  " + _
                    "  left (isnull(C.EmailId, '') + space(50),50) + " + _
                    " left (isnull(c.OffCity, '') + space(80),80) +  " + _
                    "  left (isnull(C.OfficeAddress1, '') + space(45),45) + " + _
                    " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " + _
                    "  left (isnull(C.OfficeAddress3, '') + space(45),45) +  " + _
                    "  left (isnull(C.OffCity, '') + space(45),45) + " + _
                    " left (isnull('', '') + space(45),45) + " + _
                    " left (isnull(C.Offpin,'') + space(6),6) + " + _
                    "  left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " + _
                    " From Accounts a left outer join (select acno from  CBSTRN Group by acno ) t on" + _
                    " t.acno=a.acno   " + _
                    " left outer join signatories j  on a.acno = j.acno  and isnull(j.status,0) <> 9  " + _
                    " ,Customer C "
                    ' This continues the FROM clause begun above. Customer C is comma-joined,
                    ' so the Occupation and Country outer joins attach to C. The WHERE clause
                    ' ties C to the account holder and requires a signatory row, which turns
                    ' the outer join on signatories into an inner one.
                    sqlstr = sqlstr & " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " + _
                    "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " + _
                    " where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" + GetDateStringForSQL(pDate) + "' and '" + GetDateStringForSQL(pEndDate) + "'  and isnull(b.status,0) = 0 )) and c.code = a.customernumber and a.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + "  " + _
                    " and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  "
                End If
                ' Introducers, relation D. The record carries the transacting account number
                ' from CBSTRN (t.acno). The customer details belong to the holder of the
                ' account named in IntroducedByAcno. Unlike the blocks above, this block and
                ' the guarantor block take only accounts present in CBSTRN, not frozen
                ' accounts. After them comes the guarantor block, relation E. A guarantor is a
                ' SuretyAccount row whose status is not 9, linked to a suretymaster row whose
                ' status is not 9. Its customer comes from the master's custno, and its BSR
                ' code comes from that customer's branch, not the account's. The guaranteed
                ' account must still exist in accounts with a status other than 9 and an
                ' Authorised value of 0.
                sqlstr = sqlstr & "  union all " & _
                 "  select Distinct left(isnull('INP','') + space(3),3) +  " + _
                 "   Right('00' + rtrim(ltrim(convert(char(2),'" + MonStr + "'))),2) +   " + _
                 "   Right('0000' + rtrim(ltrim(convert(char(4),'" + YearStr + "'))),4) +   " + _
                 "   left (isnull('000001','') + space(6),6)  + " + _
                 "     left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) +  " + _
                 "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),t.acno))),20) +   " + _
                 "  left (isnull('D','') + space(1),1) +  " + _
                 "   left (isnull(J.Name,'') + space(80),80)  + " + _
                 "   Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " + _
                 " left (isnull(C.FatherName, '') + space(80),80) +  " + _
                 " left (isnull(O.Descr, '') + space(50),50) +  " + _
                 " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " + _
                 " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +   " + _
                 "  Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) +   " + _
                 "  left (isnull(C.Sex,'') + space(1),1) +  " + _
                 "  Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +  " + _
                 "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'  " + _
                 "    when Isnull(c.ElectroCard,'') <> '' Then 'B' " + _
                 "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " + _
                 " left (isnull('', '') + space(10),10) + " + _
                 "  left (isnull('','') + space(20),20) +  " + _
                 "  left (isnull('','') + space(20),20) +  " + _
                 "  left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " + _
                 "  left (isnull(C.ResAddress1, '') + space(45),45) +  " + _
                 "  left (isnull(C.ResAddress2,'') + space(45),45) +  " + _
                 "  left (isnull(C.ResAddress3,'') + space(45),45) +  " + _
                 " left (isnull(C.ResCity,'') + space(45),45) +  " + _
                 "  left (isnull('','') + space(45),45) +  " + _
                 "  left (isnull(C.ResPin,'') + space(6),6) + " + _
                 "  left (isnull(C.ResPhone1,'') + space(30),30) + " + _
                 " left (isnull(c.CellPhone, '') + space(30),30) +  " + _
                 "  left (isnull(C.EmailId, '') + space(50),50) + " + _
                 " left (isnull(c.OffCity, '') + space(80),80) +  " + _
                 "  left (isnull(C.OfficeAddress1, '') + space(45),45) + " + _
                 " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " + _
                 "  left (isnull(C.OfficeAddress3, '') + space(45),45) +  " + _
                 "  left (isnull(C.OffCity, '') + space(45),45) + " + _
                 " left (isnull('', '') + space(45),45) + " + _
                 " left (isnull(C.Offpin,'') + space(6),6) + " + _
                 "  left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " + _
                 " From Accounts a " + _
                 ",(select acno from  CBSTRN Group by acno )t  " + _
                 " left outer join Introducer j  on t.acno = j.acno  ,Customer C " + _
                 " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " + _
                 "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " + _
                 "  where c.code = a.customernumber and a.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + "   and a.acno=j.IntroducedByAcno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  " + _
                 " union all   " + _
                 " select Distinct left(isnull('INP','') + space(3),3) +  " + _
                 "   Right('00' + rtrim(ltrim(convert(char(2),'" + MonStr + "'))),2) +   " + _
                 "   Right('0000' + rtrim(ltrim(convert(char(4),'" + YearStr + "'))),4) +   " + _
                 "   left (isnull('000001','') + space(6),6)  + " + _
                 "     left((select isnull(BsrCode,'') from Branchmaster where code = c.branchcode) + space(7),7) +  " + _
                 "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),j.acno))),20) +   " + _
                 "  left (isnull('E','') + space(1),1) +  " + _
                 "  left (isnull(C.Name,'') + space(80),80)  + " + _
                 "   Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " + _
                 "  left (isnull(C.FatherName, '') + space(80),80) +  " + _
                 "  left (isnull(O.Descr, '') + space(50),50) +  " + _
                 "  Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " + _
                 "  Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +   " + _
                 "  Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) +   " + _
                 "  left (isnull(C.Sex,'') + space(1),1) +  " + _
                 "  Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +  " + _
                 "    Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " + _
                 "    when Isnull(c.ElectroCard,'') <> '' Then 'B' " + _
                 "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " + _
                 " left (isnull('', '') + space(10),10) + " + _
                 "  left (isnull('','') + space(20),20) +  " + _
                 "  left (isnull('','') + space(20),20) +  " + _
                 "  left (IsNull(Pan,'') + space(10),10) +  " + _
                 "  left (isnull(C.ResAddress1, '') + space(45),45) +  " + _
                 "  left (isnull(C.ResAddress2,'') + space(45),45) +  " + _
                 "  left (isnull(C.ResAddress3,'') + space(45),45) +  " + _
                 " left (isnull(C.ResCity,'') + space(45),45) +  " + _
                 "  left (isnull('','') + space(45),45) +  " + _
                 "  left (isnull(C.ResPin,'') + space(6),6) + " + _
                 "  left (isnull(C.ResPhone1,'') + space(30),30) + " + _
                 " left (isnull(c.CellPhone, '') + space(30),30) +  " + _
                 "  left (isnull(C.EmailId, '') + space(50),50) + " + _
                 " left (isnull(c.OffCity, '') + space(80),80) +  " + _
                 "  left (isnull(C.OfficeAddress1, '') + space(45),45) + " + _
                 " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " + _
                 "  left (isnull(C.OfficeAddress3, '') + space(45),45) +  " + _
                 "  left (isnull(C.OffCity, '') + space(45),45) + " + _
                 " left (isnull('', '') + space(45),45) + " + _
                 " left (isnull(C.Offpin,'') + space(6),6) + " + _
                 "  left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " + _
                 " From (select acno from  CBSTRN Group by acno ) t  " + _
                 " inner join (select s.acno,m.custno from SuretyAccount s,suretymaster m " + _
                 " where s.SuretyCode =m.Auto and s.status <> 9 and m.status <> 9) j " + _
                 " on t.acno = j.acno  ,Customer C " + _
                 " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " + _
                 "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " + _
                 "  where c.code = j.Custno and j.acno between " + CStr(pFAcno) + " and " + CStr(pTAcno) + "   and j.acno in(select Acno from accounts where IsNull(Status,0) <> 9 and IsNull(Authorised,0)  = 0 ) " + _
                 " ) z "
            End If
            ' CBSINP must exist before the two reads below. The line query and the CSV query
            ' both read it.
            ExecuteQuery(sqlstr, True, 180)
            ' Both variants keep positions 1-9 and replace the constant 000001 in positions
            ' 10-15 with the row's Auto value, zero-padded to six digits. Auto 42 becomes
            ' 000042. The rest of the record from position 16 is copied unchanged. The CSV
            ' table reads the unmodified col1, so its csvFileCode stays 000001, and the line
            ' number appears separately as LineNumber.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' The six-digit fill uses the same last-n-characters pattern as the build query.
                ' rpad(' ',6,'0') gives a space followed by five zeros. For Auto 42 the joined
                ' text ' 0000042' is eight characters long, and substr from position 8-5 = 3
                ' yields 000042. Only the returned lines get this renumbering. The CSV reads below
                ' slice CBSINP directly.
                sqlstr = "select substr(col1,1,9) substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 ) " + _
                    "   || substr(col1,16,1016) from " + TempTable + " "
            Else
                ' Each SQL Server record built above is 1017 characters long and ends with the
                ' 30-character office phone at 988-1017. The length 1016 here only needs to reach
                ' that end: substring stops there and returns the 1002 characters from position
                ' 16. The char(6) conversion pads Auto with trailing spaces, and rtrim removes
                ' them before the zero fill. So 42 becomes 000042 rather than 42 followed by four
                ' spaces.
                sqlstr = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)  " + _
                " + substring(col1,16,1016) from " + TempTable + " "
            End If
            ' There are three CSV layouts: Oracle, CTRCSVTYPE set to "2", and the default.
            ' Appending "" turns a missing CTRCSVTYPE setting into an empty string, which
            ' selects the default layout instead of raising an error. dtCSV is assigned here,
            ' before the main lines are read, so callers receive it even though it is not the
            ' return value.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' csvRelation at position 43 shows which block produced the row. The SQL Server
                ' build uses A for holders and joint holders, B for signatories, D for introducers
                ' and E for guarantors, while the Oracle build writes only A. LineNumber is Auto
                ' itself, the same number the returned lines carry in positions 10-15. Neither
                ' read has an ORDER BY, so that number, not row position, pairs a CSV row with its
                ' line.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                  " substr(col1,4,2) as cstMonth, " & _
                  " substr(col1,6,4) as csvYear, " & _
                  " Auto as LineNumber, " & _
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
                  " from CBSINP ", "", True)
            ElseIf (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                ' Layout "2" has no month, year or file-code columns. Instead it adds cstDate,
                ' taken from pEndDate. Its offsets follow the SQL Server record layout, ending
                ' with the office phone at 988-1017.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                 " '" & chkDate & "' as cstDate, " & _
                 " Auto as LineNumber, " & _
                 " substring(col1,16,7) as csvBSRCode, " & _
                 " substring(col1,23,20) as csvAcNo, " & _
                 " substring(col1,43,1) as csvRelation, " & _
                 " substring(col1,44,80) as csvAcName, " & _
                 " substring(col1,124,10) as csvCustNo, " & _
                 " substring(col1,134,80) as csvFatherName, " & _
                 " substring(col1,214,50) as csvOccupation,  " & _
                 " substring(col1,264,8) as csvBdate, " & _
                 " substring(col1,272,1) as csvGender, " & _
                 " substring(col1,273,2) as csvNationality, " & _
                 " substring(col1,275,1) as csvIdType, " & _
                 " substring(col1,276,10) as csvIdNumber , " & _
                 " substring(col1,286,20) as csvAuthority , " & _
                 " substring(col1,306,20) as csvPlace , " & _
                 " substring(col1,326,10) as csvPan , " & _
                 " substring(col1,336,45) as csvAdd1 , " & _
                 " substring(col1,381,45) as csvAdd2 , " & _
                 " substring(col1,426,45) as csvAdd3 , " & _
                 " substring(col1,471,45) as csvAdd4 , " & _
                 " substring(col1,516,45) as csvAdd5 , " & _
                 " substring(col1,561,6) as csvPin , " & _
                 " substring(col1,567,30) as csvPhone , " & _
                 " substring(col1,597,30) as csvCell , " & _
                 " substring(col1,627,50) as csvEmail , " & _
                 " substring(col1,677,80) as csvPlaceOfWork , " & _
                 " substring(col1,757,45) as csvSecAdd1 , " & _
                 " substring(col1,802,45) as csvSecAdd2 , " & _
                 " substring(col1,847,45) as csvSecAdd3 , " & _
                 " substring(col1,892,45) as csvSecAdd4 , " & _
                 " substring(col1,937,45) as csvSecAdd5 , " & _
                 " substring(col1,982,6) as csvSecPin , " & _
                 " substring(col1,988,30) as csvSecPhone  " & _
                 " from CBSINP ", "", True)
            Else
                ' The default layout matches layout "2" but also includes csvFileCode from
                ' positions 10-15.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                   " '" & chkDate & "' as cstDate, " & _
                   " Auto as LineNumber, " & _
                   " substring(col1,10,6) as csvFileCode, " & _
                   " substring(col1,16,7) as csvBSRCode, " & _
                   " substring(col1,23,20) as csvAcNo, " & _
                   " substring(col1,43,1) as csvRelation, " & _
                   " substring(col1,44,80) as csvAcName, " & _
                   " substring(col1,124,10) as csvCustNo, " & _
                   " substring(col1,134,80) as csvFatherName, " & _
                   " substring(col1,214,50) as csvOccupation,  " & _
                   " substring(col1,264,8) as csvBdate, " & _
                   " substring(col1,272,1) as csvGender, " & _
                   " substring(col1,273,2) as csvNationality, " & _
                   " substring(col1,275,1) as csvIdType, " & _
                   " substring(col1,276,10) as csvIdNumber , " & _
                   " substring(col1,286,20) as csvAuthority , " & _
                   " substring(col1,306,20) as csvPlace , " & _
                   " substring(col1,326,10) as csvPan , " & _
                   " substring(col1,336,45) as csvAdd1 , " & _
                   " substring(col1,381,45) as csvAdd2 , " & _
                   " substring(col1,426,45) as csvAdd3 , " & _
                   " substring(col1,471,45) as csvAdd4 , " & _
                   " substring(col1,516,45) as csvAdd5 , " & _
                   " substring(col1,561,6) as csvPin , " & _
                   " substring(col1,567,30) as csvPhone , " & _
                   " substring(col1,597,30) as csvCell , " & _
                   " substring(col1,627,50) as csvEmail , " & _
                   " substring(col1,677,80) as csvPlaceOfWork , " & _
                   " substring(col1,757,45) as csvSecAdd1 , " & _
                   " substring(col1,802,45) as csvSecAdd2 , " & _
                   " substring(col1,847,45) as csvSecAdd3 , " & _
                   " substring(col1,892,45) as csvSecAdd4 , " & _
                   " substring(col1,937,45) as csvSecAdd5 , " & _
                   " substring(col1,982,6) as csvSecPin , " & _
                   " substring(col1,988,30) as csvSecPhone  " & _
                   " from CBSINP ", "", True)
            End If

            ' Each returned row has one unnamed column holding the full record, with its line
            ' number already in positions 10-15.
            Return OpenDataTable(sqlstr, "", True)
        Catch ex As Exception
            ' Any failure in building, filling or reading CBSINP is rethrown as the exception
            ' LANVOVEXError returns, tagged with this method's name and gModuleName.
            Throw LANVOVEXError(ex, "GetCBSINP", gModuleName, True)
        Finally
        End Try
    End Function

End Class
