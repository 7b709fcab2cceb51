' Stages one fixed-width text record per account holder, for accounts with rows in ARFTRN, into a
' freshly rebuilt ARFINP table. It then reads that table twice: once as numbered lines it returns,
' and once cut into named columns placed in the ByRef dtCSV. The order matters: DeleteDummyTable
' drops the old table, ExecuteQuery creates and fills the new one, and only then do the two
' OpenDataTable reads run. DBType picks the Oracle or SQL Server form of every statement, and on
' SQL Server the CTRCSVTYPE app setting also picks the CSV column set. This method does not drop
' ARFINP at the end; the next call's DeleteDummyTable does.
Imports System.Data.OleDb
Imports System.Web
Imports System.Data.SqlClient
Imports System.Environment
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class dCashTransfer
    Inherits clsCommon

#Region "RTGS/NEFT Variables"
#End Region

#Region "RTGS/NEFT Functions"

    ''' <summary>
    ''' Returns one fixed-width report line per staged row for accounts between pFAcno and
    ''' pTAcno inclusive that have rows in ARFTRN. dtCSV is replaced with the same rows split
    ''' into named fields. If ARFTRN has no rows in the range, both tables come back empty.
    ''' </summary>
    Public Function GetCBSINPNEW(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Short = 0) As DataTable
        ' Each call runs the same steps: read month and year, drop ARFINP, stage rows, build the
        ' line query, fill dtCSV, then run the line query. ARFTRN is only read, grouped by acno,
        ' so an account with three ARFTRN rows still appears once in t and gets its holder rows
        ' only once per branch. dtCSV is an Optional ByRef parameter, so when the caller leaves it
        ' out the CSV query still runs, but its table goes to a hidden local and is lost.
        Try
            ' vSplit is declared Object, so vSplit(0) and vSplit(1) are late-bound indexes into
            ' the String array that Split returns, and they compile only with Option Strict Off.
            ' In VB.NET the single As String clause gives both vYear and vMonth the String type.
            ' Both are pasted into the SQL text below as characters, not as numbers.
            Dim pMonYear As String, vSplit As Object, vYear, vMonth As String
            ' mQry first holds the staging statement and is then reassigned to the line query; the
            ' CSV queries go to OpenDataTable directly, so the value mQry holds when Return runs
            ' is the line query. pFAcno and pTAcno are Doubles joined into the text with &, so a
            ' whole account number such as 12345 appears as 12345 with no decimal point. If pFAcno
            ' is greater than pTAcno, BETWEEN matches nothing, ARFINP is created empty and both
            ' tables come back with no rows.
            Dim mQry As String

            ' The returned string is split on "|" into year, then month. Fewer than two parts
            ' makes vSplit(1) throw, and that error is rethrown through LANVOVEXError below.
            pMonYear = GetMonYearForDate(pDate)
            ' Parts after the second are ignored, so a string with three parts still yields the
            ' year from the first part and the month from the second. Neither part is checked for
            ' being numeric: whatever text they hold is padded and written into every record's
            ' header.
            vSplit = Split(pMonYear, "|")
            ' vYear fills chars 6-9 of each staged record. Both branches prefix "0000" and keep
            ' the last four characters, so "5" becomes "0005" and a value longer than four
            ' characters loses its leading characters.
            vYear = vSplit(0)
            ' vMonth fills chars 4-5. Both branches prefix "00" and keep the last two characters:
            ' "7" gives "007" and ends as "07", while "12" gives "0012" and ends as "12". SQL
            ' Server first converts the quoted text to char(2), which keeps only its first two
            ' characters before trimming and padding.
            vMonth = vSplit(1)

            ' The name is fixed, so every call rebuilds the same table. The CSV queries below
            ' name ARFINP directly.
            TempTable = "ARFINP"
            ' CREATE TABLE AS SELECT in Oracle and SELECT INTO in SQL Server both fail if the
            ' target table already exists, so the table from an earlier run must go first.
            DeleteDummyTable(TempTable)

            ' The branches stage different rows. Oracle takes only JointNames holders, with each
            ' holder's Customer data found through CustNo. SQL Server also adds the account's own
            ' customer and its signatories. Both keep only accounts whose Status is not 9 (a null
            ' Status counts as 0 and is kept) and whose Authorised is 0 or null. The layouts
            ' differ too: Oracle uses a 7-char BSR field and builds at most 1027 chars, while SQL
            ' Server uses 20 chars and builds 1188. Oracle's Auto comes from ROWNUM and SQL
            ' Server's from IDENTITY, and neither has an ORDER BY, so numbers follow the join
            ' plan, not account order.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle CREATE TABLE AS SELECT. The inner join to JointNames means only
                ' accounts with at least one JointNames row appear, one row per joint name,
                ' with relation always 'A'. Text fields use substr(x || rpad(' ',n,' '),1,n)
                ' to pad or cut to exactly n chars. A null x concatenates as empty in Oracle,
                ' so it becomes n spaces. Numbers are left-padded with zeros and the last n
                ' chars are kept. Example for acno 12345, n=20: ' ' plus 19 zeros plus '12345'
                ' is 25 chars, substr from 6 gives 15 zeros then 12345. The header takes chars
                ' 1-15: 'INP', month (2), year (4), '000001'.
                mQry = "    Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " & _
                     " 'INP' || " & _
                     "    '" & Microsoft.VisualBasic.Right("00" & vMonth, 2) & "' ||  " & Microsoft.VisualBasic.Right("0000" & vYear, 4) & " ||  '000001' || " & _
                     " substr((select nvl(BsrCode,' ') from Branchmaster where code = a.branchcode) || rpad(' ',7,' '),1,7) || " & _
                     " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " & _
                     " 'A' || " & _
                     " substr(C.Name || rpad(' ',80,' '),1,80) || " & _
                     " substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))))-9 ) || " & _
                     " substr(C.FatherName || rpad(' ',80,' '),1,80) || " & _
                     " substr(O.Descr || rpad(' ',50,' '),1,50) || " & _
                     " to_char(c.BirthDate,'DD') ||    " & _
                     " to_char(c.BirthDate,'MM') ||    " & _
                     " to_char(c.BirthDate,'YYYY') ||   " & _
                     " substr(C.Sex || rpad(' ',1,' '),1,1) || " & _
                     " substr(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))), length(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))))-1 ) ||  " & _
                     "  NVL(case when NVL(c.PassportNumber,'0') <> '0' then 'A'   " & _
                     "   when NVL(c.ElectroCard,'0') <> '0' Then 'B'   " & _
                     "   When NVL(c.pan,'0') <> '0' then 'C' end, 'Z')  ||  " & _
                     " substr(' ' || rpad(' ',20,' '),1,20) ||  " & _
                     " substr(' ' || rpad(' ',20,' '),1,20) ||  " & _
                     " substr(' ' || rpad(' ',20,' '),1,20) ||  " & _
                     " substr(C.Pan || rpad(' ',10,' '),1,10) ||  " & _
                     " substr(C.ResAddress1 || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(C.ResAddress2 || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(C.ResAddress3 || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(C.ResCity || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) ||  " & _
                     " substr(C.ResPhone1 || rpad(' ',30,' '),1,30) ||  " & _
                     " substr(C.CellPhone || rpad(' ',30,' '),1,30) ||  " & _
                     " substr(C.EmailId || rpad(' ',50,' '),1,50) ||  " & _
                     " substr(C.OffCity || rpad(' ',80,' '),1,80) ||  " & _
                     " substr(C.OfficeAddress1 || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(C.OfficeAddress2 || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(C.OfficeAddress3 || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(C.OffCity || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                     " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))))-5 ) ||  " & _
                     " substr(C.OffPhone2 || rpad(' ',30,' '),1,30) as " & _
                     " Col1 " & _
                     "  From " & _
                     "(select acno from " & _
                     " ARFTRN" & " Group by acno )t" & _
                     ", Customer C,Accounts a, Occupation O,Country co ,JointNames j  " & _
                     " where t.acno = a.acno and t.acno = j.acno and a.acno = j.acno  and j.CustNo = c.Code " & _
                     "  and a.acno between " & pFAcno & " and " & pTAcno & "  " & _
                     "  and  c.Country =co.code(+) and c.Occupation =o.code(+)  " & _
                     " and UPPER(o.langid) = 'EN-US' and UPPER(co.LangId) = 'EN-US' and NVL(a.Status,0) <> 9 " & _
                     " and NVL(a.Authorised,0)  = 0  "
            Else
                ' SQL Server builds three UNION ALL branches into one SELECT INTO, which
                ' numbers the rows through IDENTITY. First branch: the account's own customer,
                ' relation 'A', only for accounts with no JointNames row and no signatory
                ' whose status is not 9. Second: one row per JointNames entry, relation 'A'.
                ' Third: one row per signatory, relation 'B'. Record layout, 1188 chars:
                ' header 1-15, BSR 16-35, account 36-55, name 56-135, customer code 136-145,
                ' relation 146, residence block 147-435, correspondence block 436-724, then
                ' phones, email, PAN and the remaining fields, ending with occupation at
                ' 1139-1188.
                mQry = " " & _
                     "  select  Distinct IDENTITY(int, 1,1) AS Auto, z.* into  " & TempTable & _
                     " from ( " & _
                     "  select left(isnull('INP','') + space(3),3) +     Right('00' + rtrim(ltrim(convert(char(2),'" & vMonth & "'))),2) +    Right('0000' + rtrim(ltrim(convert(char(4),'" & vYear & "'))),4) + " & _
                     "   left (isnull('000001','') + space(6),6) + " & _
                     "   left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) + " & _
                     "  Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +   " & _
                     " left (isnull(C.Name,'') + space(80),80)  +     " & _
                     " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " & _
                     " left (isnull('A','') + space(1),1) +     " & _
                     " left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'') + " & _
                     " ' ' + isnull(C.ResAddress3,'') + space(225),225) +    " & _
                     " left (isnull(C.ResCity,'') + space(50),50) +     " & _
                     " LEFT (isnull(S1.ResShortname,'ZZ')  + space(2),2) +  " & _
                     " left (isnull(C.ResPin,'') + space(10),10) +  " & _
                     " left (isnull('IN','') + space(2),2) +  " & _
                     " left (isnull(C.OfficeAddress1, '') + ' ' " & _
                     " + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +     " & _
                     " left (isnull(c.OffCity, '') + space(50),50) +     " & _
                     " LEFT (isnull(S2.CorShortname,'ZZ') + space(2),2) +  " & _
                     " left (isnull(C.Offpin,'') + space(10),10) +   " & _
                     " left (isnull('IN','') + space(2),2) +  " & _
                     " left (isnull(C.ResPhone1,'') + space(30),30) +    " & _
                     " left (isnull(c.CellPhone, '') + space(30),30) +     " & _
                     " left (isnull(c.ResFax,'') + space(30),30) +    " & _
                     " left (isnull(C.EmailId, '') + space(50),50) +    " & _
                     " left (isnull(C.PAN, '') + space(10),10) +    " & _
                     " left (isnull('', '') + space(30),30) +   " & _
                     " left (isnull(C.Sex,'X') + space(1),1) +     " & _
                     " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +  " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) + " & _
                     "  '-' +  " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " & _
                     " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'    " & _
                     "  when Isnull(c.ElectroCard,'') <> '' Then 'B'    " & _
                     "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +    " & _
                     " left (isnull('', '') + space(20),20) +   " & _
                     " left (isnull('','') + space(20),20) +     " & _
                     " left (isnull('','') + space(20),20) +     " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +     " & _
                     " left (isnull('','') + space(80),80) +     " & _
                     " left (isnull(C.FatherName, '') + space(80),80) +     " & _
                     " left (isnull(O.Descr, '') + space(50),50)       as " & _
                     " Col1  " & _
                     "  From " & _
                     "(select acno from " & _
                     " ARFTRN" & " Group by acno )t" & _
                     ",Accounts a  " & _
                     " left outer join Customer C on a.Customernumber = c.code " & _
                     " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'   " & _
                     " left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " & _
                     " left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code  " & _
                     " left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" & _
                     " where t.acno = a.acno and a.acno between " & pFAcno & " and " & pTAcno & " " & _
                     " and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0   " & _
                     " and a.acno not in(select acno from jointnames) and a.acno not in(select acno from signatories where isnull(status,0) <> 9 )" & _
                     " "
                ' UNION ALL keeps duplicates across branches. DISTINCT in each branch removes
                ' only identical lines within that branch. In the signatory branch, the name
                ' comes from the signatory row, but address, PAN and birth date come from the
                ' account's own customer (c.code = a.customernumber).
                mQry = mQry & " union all  " & _
                     " select Distinct left(isnull('INP','') + space(3),3) +     Right('00' + rtrim(ltrim(convert(char(2),'" & vMonth & "'))),2) +    Right('0000' + rtrim(ltrim(convert(char(4),'" & vYear & "'))),4) + " & _
                     "   left (isnull('000001','') + space(6),6) + " & _
                     "   left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) + " & _
                     "  Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +   " & _
                     " left (isnull(j.Name,'') + space(80),80)  +     " & _
                     " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " & _
                     " left (isnull('A','') + space(1),1) +     " & _
                     " left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'') + " & _
                     " ' ' + isnull(C.ResAddress3,'') + space(225),225) +    " & _
                     " left (isnull(C.ResCity,'') + space(50),50) +     " & _
                     " LEFT (isnull(S1.ResShortname,'ZZ')  + space(2),2) +  " & _
                     " left (isnull(C.ResPin,'') + space(10),10) +  " & _
                     " left (isnull('IN','') + space(2),2) +  " & _
                     " left (isnull(C.OfficeAddress1, '') + ' ' " & _
                     " + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +     " & _
                     " left (isnull(c.OffCity, '') + space(50),50) +     " & _
                     " LEFT (isnull(S2.CorShortname,'ZZ') + space(2),2) +  " & _
                     " left (isnull(C.Offpin,'') + space(10),10) +   " & _
                     " left (isnull('IN','') + space(2),2) +  " & _
                     " left (isnull(C.ResPhone1,'') + space(30),30) +    " & _
                     " left (isnull(c.CellPhone, '') + space(30),30) +     " & _
                     " left (isnull(c.ResFax,'') + space(30),30) +    " & _
                     " left (isnull(C.EmailId, '') + space(50),50) +    " & _
                     " left (isnull(C.PAN, '') + space(10),10) +    " & _
                     " left (isnull('', '') + space(30),30) +   " & _
                     " left (isnull(C.Sex,'X') + space(1),1) +     " & _
                     " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +  " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) + '-' +   " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " & _
                     " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'    " & _
                     "  when Isnull(c.ElectroCard,'') <> '' Then 'B'    " & _
                     "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +    " & _
                     " left (isnull('', '') + space(20),20) +   " & _
                     " left (isnull('','') + space(20),20) +     " & _
                     " left (isnull('','') + space(20),20) +     " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +     " & _
                     " left (isnull('','') + space(80),80) +     " & _
                     " left (isnull(C.FatherName, '') + space(80),80) +     " & _
                     " left (isnull(O.Descr, '') + space(50),50)       as " & _
                     " Col1  " & _
                     " From Accounts a ,(select acno from " & _
                     " ARFTRN" & " Group by acno )t " & _
                     " left outer join JointNames j  on t.acno = j.acno  and isnull(j.status,0) <> 9 " & _
                     " left outer join Customer C on j.CustNo = c.code " & _
                     " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " & _
                     " left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " & _
                     " left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code " & _
                     " left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" & _
                     " where t.acno = a.acno and a.acno between " & pFAcno & " and " & pTAcno & " " & _
                     "  and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0   " & _
                     " union all  " & _
                     " select Distinct left(isnull('INP','') + space(3),3) +     Right('00' + rtrim(ltrim(convert(char(2),'" & vMonth & "'))),2) +    Right('0000' + rtrim(ltrim(convert(char(4),'" & vYear & "'))),4) + " & _
                     "   left (isnull('000001','') + space(6),6) + " & _
                     "   left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(20),20) + " & _
                     "  Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) +   " & _
                     " left (isnull(J.Name,'') + space(80),80)  +     " & _
                     " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) +   " & _
                     " left (isnull('B','') + space(1),1) +     " & _
                     " left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'') + " & _
                     " ' ' + isnull(C.ResAddress3,'') + space(225),225) +    " & _
                     " left (isnull(C.ResCity,'') + space(50),50) +     " & _
                     " LEFT (isnull(S1.ResShortname,'ZZ')  + space(2),2) +  " & _
                     " left (isnull(C.ResPin,'') + space(10),10) +  " & _
                     " left (isnull('IN','') + space(2),2) +  " & _
                     " left (isnull(C.OfficeAddress1, '') + ' ' " & _
                     " + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '') + space(225),225) +     " & _
                     " left (isnull(c.OffCity, '') + space(50),50) +     " & _
                     " LEFT (isnull(S2.CorShortname,'ZZ') + space(2),2) +  " & _
                     " left (isnull(C.Offpin,'') + space(10),10) +   " & _
                     " left (isnull('IN','') + space(2),2) +  " & _
                     " left (isnull(C.ResPhone1,'') + space(30),30) +    " & _
                     " left (isnull(c.CellPhone, '') + space(30),30) +     " & _
                     " left (isnull(c.ResFax,'') + space(30),30) +    " & _
                     " left (isnull(C.EmailId, '') + space(50),50) +    " & _
                     " left (isnull(C.PAN, '') + space(10),10) +    " & _
                     " left (isnull('', '') + space(30),30) +   " & _
                     " left (isnull(C.Sex,'X') + space(1),1) +     " & _
                     " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + '-' +  " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) + '-' +    " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +   " & _
                     " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A'    " & _
                     "  when Isnull(c.ElectroCard,'') <> '' Then 'B'    " & _
                     "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  +    " & _
                     " left (isnull('', '') + space(20),20) +   " & _
                     " left (isnull('','') + space(20),20) +     " & _
                     " left (isnull('','') + space(20),20) +     " & _
                     " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) +     " & _
                     " left (isnull('','') + space(80),80) +     " & _
                     " left (isnull(C.FatherName, '') + space(80),80) +     " & _
                     " left (isnull(O.Descr, '') + space(50),50)       as " & _
                     " Col1  " & _
                     "  From Accounts a ,(select acno from " & _
                     " ARFTRN" & " Group by acno )t  " & _
                     " left outer join signatories j  on t.acno = j.acno  and isnull(j.status,0) <> 9  " & _
                     " ,Customer C   " & _
                     " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " & _
                     "   left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " & _
                     " left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code " & _
                     " left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code " & _
                     " where t.acno = a.acno and c.code = a.customernumber and a.acno between " & pFAcno & " and " & pTAcno & "  " & _
                     " and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0 " & _
                     " ) z "
            End If

            ' Staging has to complete before the line and CSV queries read ARFINP. If this
            ' throws, the catch below wraps the error and ARFINP may remain until the next
            ' call deletes it again.
            ExecuteQuery(mQry, True, 180)

            ' Neither line query has an ORDER BY, so lines can come back in any order. Auto sits
            ' at chars 10-15 of an Oracle line and at chars 1-6 of a SQL Server line, and it
            ' matches LineNumber in dtCSV, so rows should be paired by that value, not by
            ' position. In Oracle, length 1016 from char 16 reaches char 1031, past the at most
            ' 1027 chars staged, so the whole remainder is taken and an output line is as long as
            ' its record. A SQL Server line is 6 + 8 + 1173 = 1187 chars. More than 999999 staged
            ' rows would make Oracle's six-char cast of Auto fail.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle output line. Chars 1-9 ('INP', month, year) are kept, the fixed
                ' '000001' at 10-15 is replaced by Auto zero-padded to 6 digits, and the
                ' record continues from char 16. Example: Auto 42 gives ' 00000' || '42', 8
                ' chars; substr from 3 gives '000042'.
                mQry = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 ) " & _
                    "    || substr(col1,16,1016) from " & TempTable & " "
            Else
                ' SQL Server output line. It drops the 15-char header and starts with Auto
                ' right-aligned in 6 spaces, then the value 1 right-aligned in 8 spaces.
                ' Example: Auto 42 gives '    42' + '       1'. Length 1187 is more than the
                ' rest of the 1188-char record, so the whole record from char 16 onward is
                ' taken.
                mQry = " select " & _
                     " Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) + " & _
                     "Right(space(8) + rtrim(ltrim(convert(char(8),1))),8)   + " & _
                     "substring(col1,16,1187) from " & TempTable   ' no delimeter added in letter
            End If

            ' The CSV reads col1 straight from ARFINP. csvFileCode therefore shows the fixed
            ' header code, and the row number arrives separately as LineNumber from Auto. The
            ' table name is hard-coded in all three CSV queries and must stay equal to
            ' TempTable. Only the Oracle CSV carries mReportSrNo, as csvRepSrNo.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' This branch runs for every Oracle database whatever CTRCSVTYPE holds, because
                ' the setting is read only on the non-Oracle path. mReportSrNo, a Short that
                ' defaults to 0, is turned into text and quoted, so csvRepSrNo is a string column
                ' with the same value, '0' when the caller passes nothing, on every row. The
                ' Oracle table has 38 columns, and its names differ from the SQL Server sets
                ' (csvFatherName against csvFather, five csvAdd fields against csvResAdd).
                ' csvBdate here is 8 chars of day, month and year with no separators, while SQL
                ' Server gives 10 chars of year-month-day with hyphens.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " & _
                                    " substr(col1,4,2) as cstMonth, " & _
                                    " substr(col1,6,4) as csvYear, " & _
                                    " Auto as LineNumber,'" & mReportSrNo & "' as csvRepSrNo, " & _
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
                                    " substr(col1,276,10) as csvIdNumber ," & _
                                    " substr(col1,286,20) as csvAuthority ," & _
                                    " substr(col1,306,20) as csvPlace ," & _
                                    " substr(col1,326,10) as csvPan ," & _
                                    " substr(col1,336,45) as csvAdd1 ," & _
                                    " substr(col1,381,45) as csvAdd2 ," & _
                                    " substr(col1,426,45) as csvAdd3 ," & _
                                    " substr(col1,471,45) as csvAdd4 ," & _
                                    " substr(col1,516,45) as csvAdd5 ," & _
                                    " substr(col1,561,6) as csvPin ," & _
                                    " substr(col1,567,30) as csvPhone ," & _
                                    " substr(col1,597,30) as csvCell ," & _
                                    " substr(col1,627,50) as csvEmail ," & _
                                    " substr(col1,677,80) as csvPlaceOfWork ," & _
                                    " substr(col1,757,45) as csvSecAdd1 ," & _
                                    " substr(col1,802,45) as csvSecAdd2 ," & _
                                    " substr(col1,847,45) as csvSecAdd3 ," & _
                                    " substr(col1,937,45) as csvSecAdd4 ," & _
                                    " substr(col1,982,45) as csvSecAdd5 ," & _
                                    " substr(col1,1027,6) as csvSecPin ," & _
                                    " substr(col1,1033,30) as csvSecPhone  " & _
                                    " from ARFINP  ", "", True)
            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper() = "2" Then
                ' Layout used when the CTRCSVTYPE app setting is exactly "2". It matches the
                ' default below except that csvFileCode is left out.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                                        " substring(col1,4,2) as cstMonth, " & _
                                        " substring(col1,6,4) as csvYear, " & _
                                        " Auto as LineNumber, " & _
                                        " substring(col1,16,20) as csvBSRCode, " & _
                                        " substring(col1,36,20) as csvAcNo, " & _
                                        " substring(col1,56,80) as csvAcName, " & _
                                        " substring(col1,136,10) as csvCustNo, " & _
                                        " substring(col1,146,1) as csvRelation, " & _
                                        " substring(col1,147,225) as csvResAdd, " & _
                                        "substring(col1,372,50) as csvResCity, " & _
                                        "substring(col1,422,2) as csvResState, " & _
                                        "substring(col1,424,10) as csvResPin , " & _
                                        "substring(col1,434,2) as csvResCountry, " & _
                                        " substring(col1,436,225) as csvCorrAdd, " & _
                                        "substring(col1,661,50) as csvCorrCity, " & _
                                        "substring(col1,711,2) as csvCorrState, " & _
                                        "substring(col1,713,10) as csvCorrPin , " & _
                                        "substring(col1,723,2) as csvcorrCountry, " & _
                                        " substring(col1,725,30) as csvPhone , " & _
                                        " substring(col1,755,30) as csvCell , " & _
                                        " substring(col1,785,30) as csvFax , " & _
                                        " substring(col1,815,50) as csvEmail , " & _
                                        " substring(col1,865,10) as csvPan , " & _
                                        " substring(col1,875,30) as csvUIN , " & _
                                        " substring(col1,905,1) as csvGender, " & _
                                        " substring(col1,906,10) as csvBdate, " & _
                                        " substring(col1,916,1) as csvIdType," & _
                                        "substring(col1,917,20) as csvIdNumber ," & _
                                        " substring(col1,937,20) as csvAuthority ," & _
                                        "substring(col1,957,20) as csvPlace ," & _
                                        "substring(col1,977,2) as csvNationality, " & _
                                        " substring(col1,979,80) as csvPlaceOfWork ," & _
                                        "substring(col1,1059,80) as csvFather," & _
                                        " substring(col1,1139,50) as csvOccupation" & _
                                        " from ARFINP  ", "", True)
            Else
                ' Any other CTRCSVTYPE value, including a missing setting, lands here: the &
                ' "" turns Nothing into an empty string before ToUpper.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                                        " substring(col1,4,2) as cstMonth, " & _
                                        " substring(col1,6,4) as csvYear, " & _
                                        " Auto as LineNumber, " & _
                                        " substring(col1,10,6) as csvFileCode, " & _
                                        " substring(col1,16,20) as csvBSRCode, " & _
                                        " substring(col1,36,20) as csvAcNo, " & _
                                        " substring(col1,56,80) as csvAcName, " & _
                                        " substring(col1,136,10) as csvCustNo, " & _
                                        " substring(col1,146,1) as csvRelation, " & _
                                        " substring(col1,147,225) as csvResAdd, " & _
                                        "substring(col1,372,50) as csvResCity, " & _
                                        "substring(col1,422,2) as csvResState, " & _
                                        "substring(col1,424,10) as csvResPin , " & _
                                        "substring(col1,434,2) as csvResCountry, " & _
                                        " substring(col1,436,225) as csvCorrAdd, " & _
                                        "substring(col1,661,50) as csvCorrCity, " & _
                                        "substring(col1,711,2) as csvCorrState, " & _
                                        "substring(col1,713,10) as csvCorrPin , " & _
                                        "substring(col1,723,2) as csvcorrCountry, " & _
                                        " substring(col1,725,30) as csvPhone , " & _
                                        " substring(col1,755,30) as csvCell , " & _
                                        " substring(col1,785,30) as csvFax , " & _
                                        " substring(col1,815,50) as csvEmail , " & _
                                        " substring(col1,865,10) as csvPan , " & _
                                        " substring(col1,875,30) as csvUIN , " & _
                                        " substring(col1,905,1) as csvGender, " & _
                                        " substring(col1,906,10) as csvBdate, " & _
                                        " substring(col1,916,1) as csvIdType," & _
                                        "substring(col1,917,20) as csvIdNumber ," & _
                                        " substring(col1,937,20) as csvAuthority ," & _
                                        "substring(col1,957,20) as csvPlace ," & _
                                        "substring(col1,977,2) as csvNationality, " & _
                                        " substring(col1,979,80) as csvPlaceOfWork ," & _
                                        "substring(col1,1059,80) as csvFather," & _
                                        " substring(col1,1139,50) as csvOccupation" & _
                                        " from ARFINP  ", "", True)
            End If

            ' dtCSV is assigned before this query runs. A failure here still leaves the caller
            ' with the new CSV table.
            Return OpenDataTable(mQry, "", True)
        Catch ex As Exception
            ' Every failure in this method, including the split of the month/year string, is
            ' rethrown with this function name and gModuleName.
            Throw LANVOVEXError(ex, "GetCBSINPNEW", gModuleName, True)
        End Try
    End Function

#End Region

End Class
