' Builds a fixed-width line for each person tied to an account in a given range that has rows in
' CBSTRN, stores the lines in the CBSINP work table, and returns them numbered. GetMonYearForDate
' supplies the month and year, DeleteDummyTable clears any earlier table, and ExecuteQuery creates
' and fills CBSINP. Two OpenDataTable reads follow: one splits the stored lines into named fields
' for dtCSV, and the other returns the numbered lines. The order matters because both reads need
' the table the build step creates. DBType picks Oracle or SQL Server syntax for each step, and
' any exception is rethrown through LANVOVEXError.
Imports System.Data.OracleClient
Imports System.Transactions
Imports System.Configuration

Imports Solroza.Banking.CBS.CBSData.clsCommon
Imports Solroza.Banking.CBS.CBSData.basGen

Imports Solroza.Banking.CBS.Enums

Partial Public Class dCashTransfer
    Inherits clsCommon

#Region "Income Tax"

    ''' <summary>
    ''' Builds the CBSINP work table of fixed-width customer lines for accounts from pFAcno to
    ''' pTAcno that appear in CBSTRN. Both ends of the range are included (BETWEEN). It returns the
    ''' lines with their line numbers spliced in. On success, dtCSV is replaced by a
    ''' column-by-column breakdown of the same rows. If pFAcno is above pTAcno, no account matches
    ''' and both tables are empty. Only the month and year of pDate are used.
    ''' </summary>
    Public Function GetCBSINP(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing) As DataTable

        ' Receives the pipe-separated text from GetMonYearForDate. Nothing else reads it except
        ' the Split below.
        Dim strMonYear As String
        ' Declared without As, so it is an Object. It holds the String array from Split, and the
        ' indexing below is resolved at run time.
        Dim vMonYear

        ' Month text as returned. Both dialects pad it to two digits, so a month of "3" is written
        ' as "03". Oracle pads it in VB with Right, and SQL Server pads it inside the SQL.
        Dim pMon As String
        ' Year text, padded to four characters in the same way. A longer value keeps only its last
        ' four characters in the Oracle branch.
        Dim pYear As String
        ' Holds two different statements in turn: first the build query, then the numbering
        ' select. The build text must be run by ExecuteQuery before it is overwritten.
        Dim strsql As String

        ' One Try covers the drop, the build and both reads. The Catch only rethrows, so when a
        ' read fails, the CBSINP built by this call stays in place until the next call drops it.
        Try

            ' The returned text is split on "|". The year is read from the first part and the
            ' month from the second. Swapping them would cut the year down to the two-character
            ' month field.
            strMonYear = GetMonYearForDate(CDate(pDate))
            ' If the text has no "|", Split returns a single element. Reading vMonYear(1) then
            ' raises an index error, which the Catch rethrows.
            vMonYear = Split(strMonYear, "|")

            ' Index 0 is the year part. It goes into characters 6 to 9 of every line.
            pYear = vMonYear(0)
            ' Index 1 is the month part. It goes into characters 4 and 5 of every line, just after
            ' the three-letter file type.
            pMon = vMonYear(1)

            ' The breakdown queries below name CBSINP directly, so this name and theirs must stay
            ' the same.
            TempTable = "CBSINP"

            ' Create Table ... as select and select ... into both fail if the table already
            ' exists, so a table left from an earlier call is dropped first. The table is not
            ' dropped at the end; it stays until the next call.
            DeleteDummyTable(TempTable)

            ' Oracle makes the table with Create Table ... as select. It pads numbers with
            ' substr(rpad(' ',n,'0') || value, length-(n-1)), which keeps the last n characters.
            ' For example, acno 123 with n 20 gives a 23-character string; reading from position 4
            ' yields 17 zeros and then 123. SQL Server uses select ... into. There,
            ' left(isnull(x,'') + space(n), n) pads or cuts text to exactly n characters. The
            ' isnull wrappers matter because + with a NULL part yields NULL under default
            ' settings, which would empty the whole Col1.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                ' Oracle builds one line, with relation A, for each JointNames row of an account
                ' found in CBSTRN. Signatory, introducer and surety lines exist only in the SQL
                ' Server branch. Auto is Rownum, so the numbering follows the order in which rows
                ' are produced.
                strsql = "" _
                       & "    Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto,   'INP' || " _
                       & "    '" & Microsoft.VisualBasic.Right("00" & pMon, 2) & "' ||  " _
                       & "" & Microsoft.VisualBasic.Right("0000" & pYear, 4) & " ||  '000001' || " _
                        & " substr((select nvl(BsrCode,' ') from Branchmaster where code = a.branchcode) || rpad(' ',7,' '),1,7) || " _
                        & " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " _
                        & " 'A' || " _
                        & " substr(C.Name || rpad(' ',80,' '),1,80) || " _
                        & " substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(c.code as varchar2(10)))))-9 ) || " _
                        & " substr(C.FatherName || rpad(' ',80,' '),1,80) || " _
                        & " substr(O.Descr || rpad(' ',50,' '),1,50) || " _
                        & " to_char(c.BirthDate,'DD') ||  " _
                        & "   to_char(c.BirthDate,'MM') ||  " _
                        & "   to_char(c.BirthDate,'YYYY') || " _
                        & " substr(C.Sex || rpad(' ',1,' '),1,1) || " _
                        & " substr(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))), length(rpad(' ', 2, '0') || rtrim(ltrim(cast(c.country as varchar2(2)))))-1 ) || " _
                        & "  NVL(case when NVL(c.PassportNumber,'0') <> '0' then 'A' " _
                        & "    when NVL(c.ElectroCard,'0') <> '0' Then 'B' " _
                        & "    When NVL(c.pan,'0') <> '0' then 'C' end, 'Z')  || " _
                        & " substr(' ' || rpad(' ',20,' '),1,20) || " _
                        & " substr(' ' || rpad(' ',20,' '),1,20) || " _
                        & " substr(' ' || rpad(' ',20,' '),1,20) || " _
                        & " substr(C.Pan || rpad(' ',10,' '),1,10) || " _
                        & " substr(C.ResAddress1 || rpad(' ',45,' '),1,45) || " _
                        & " substr(C.ResAddress2 || rpad(' ',45,' '),1,45) || " _
                        & " substr(C.ResAddress3 || rpad(' ',45,' '),1,45) || " _
                        & " substr(C.ResCity || rpad(' ',45,' '),1,45) || " _
                        & " substr(' ' || rpad(' ',45,' '),1,45) || " _
                        & " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) || " _
                        & " substr(C.ResPhone1 || rpad(' ',30,' '),1,30) || " _
                        & " substr(C.CellPhone || rpad(' ',30,' '),1,30) || " _
                        & " substr(C.EmailId || rpad(' ',50,' '),1,50) || " _
                        & " substr(C.OffCity || rpad(' ',80,' '),1,80) || " _
                        & " substr(C.OfficeAddress1 || rpad(' ',45,' '),1,45) || " _
                        & " substr(C.OfficeAddress2 || rpad(' ',45,' '),1,45) || " _
                        & " substr(C.OfficeAddress3 || rpad(' ',45,' '),1,45) || " _
                        & " substr(C.OffCity || rpad(' ',45,' '),1,45) || " _
                        & " substr(' ' || rpad(' ',45,' '),1,45) || " _
                        & " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.Offpin as varchar2(6)))))-5 ) || " _
                        & " substr(C.OffPhone2 || rpad(' ',30,' '),1,30) as  Col1 " _
                        & "  From (select acno from  CBSTRN Group by acno )t, Customer C,Accounts a, Occupation O,Country co ,JointNames j " _
                        & "  where t.acno = a.acno and t.acno = j.acno and a.acno = j.acno  and j.CustNo = c.Code " _
                        & "  and a.acno between " & pFAcno & " and " & pTAcno & "" _
                        & "  and  c.Country =co.code(+) and c.Occupation =o.code(+)  " _
                        & "  and UPPER(o.langid) = 'EN-US' and UPPER(co.LangId) = 'EN-US' and NVL(a.Status,0) <> 9  and NVL(a.Authorised,0)  = 0 "

            Else

                ' SQL Server gathers every role into one derived table z. IDENTITY numbers the
                ' rows as they are written into TempTable.
                strsql = "" _
                       & "  select  Distinct IDENTITY(int, 1,1) AS Auto, z.* into  " & TempTable & " from ( " _
                       + "  select left(isnull('INP','') + space(3),3) +    " _
                       + " Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) + " _
                       + "  Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " _
                       + "  left (isnull('000001','') + space(6),6)  +  " _
                       + "   left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) + " _
                       + "   Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) + " _
                       + "   left (isnull('A','') + space(1),1) +  " _
                       + "      left (isnull(C.Name,'') + space(80),80)  +  " _
                       + "    Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) + " _
                       + "   left (isnull(C.FatherName, '') + space(80),80) +  " _
                       + "   left (isnull(O.Descr, '') + space(50),50) + " _
                       + "   Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +  " _
                       + "  Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +" _
                       + " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + " _
                       + "    left (isnull(C.Sex,'') + space(1),1) +  " _
                       + "     Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) + " _
                       + "   Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " _
                       + "   when Isnull(c.ElectroCard,'') <> '' Then 'B' " _
                       + "   When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " _
                       + "  left (isnull('', '') + space(10),10) + " _
                       + " left (isnull('','') + space(20),20) +  " _
                       + "  left (isnull('','') + space(20),20) +  " _
                       + " left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) + " _
                       + " left (isnull(C.ResAddress1, '') + space(45),45) +  " _
                       + "   left (isnull(C.ResAddress2,'') + space(45),45) +  " _
                       + "   left (isnull(C.ResAddress3,'') + space(45),45) + " _
                       + " left (isnull(C.ResCity,'') + space(45),45) +  " _
                       + "   left (isnull('','') + space(45),45) +  " _
                       + "   left (isnull(C.ResPin,'') + space(6),6) + " _
                       + "left (isnull(C.ResPhone1,'') + space(30),30) + " _
                       + " left (isnull(c.CellPhone, '') + space(30),30) +  " _
                       + "   left (isnull(C.EmailId, '') + space(50),50) + " _
                       + " left (isnull(c.OffCity, '') + space(80),80) +  " _
                       + "   left (isnull(C.OfficeAddress1, '') + space(45),45) + " _
                       + " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " _
                       + "   left (isnull(C.OfficeAddress3, '') + space(45),45) +  " _
                       + "   left (isnull(C.OffCity, '') + space(45),45) + " _
                       + " left (isnull('', '') + space(45),45) + " _
                       + " left (isnull(C.Offpin,'') + space(6),6) +  " _
                       + " left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " _
                       + " From (select acno from  CBSTRN Group by acno )t,Accounts a  " _
                       + " left outer join Customer C on a.Customernumber = c.code " _
                       + " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " _
                       + " left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " _
                       + " where t.acno = a.acno and a.acno between " & pFAcno & " and " & pTAcno & "" _
                       + " and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0   " _
                       + "  and a.acno not in(select acno from jointnames) and a.acno not in(select acno from signatories where isnull(status,0) <> 9  ) "


                ' Joint holders also get relation A. The name comes from JointNames, while the
                ' customer number and personal details come from the Customer row matched on
                ' CustNo. If no such Customer row exists, the left join leaves C empty: the
                ' customer number prints as ten zeros and the details as blanks.
                strsql = strsql + " union all  " _
                                   & " select Distinct left(isnull('INP','') + space(3),3) +    " _
                                   & " Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) + " _
                                   & " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " _
                                   & " left (isnull('000001','') + space(6),6)  +  " _
                                   & "  left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) + " _
                                   & "  Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) + " _
                                   & "  left (isnull('A','') + space(1),1) +  " _
                                   & " left (isnull(j.Name,'') + space(80),80)  +  " _
                                   & " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) + " _
                                   & " left (isnull(C.FatherName, '') + space(80),80) +  " _
                                   & " left (isnull(O.Descr, '') + space(50),50) + " _
                                   & " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +  " _
                                   & " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +" _
                                   & " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + " _
                                   & " left (isnull(C.Sex,'') + space(1),1) +  " _
                                   & " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) + " _
                                   & " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " _
                                   & "  when Isnull(c.ElectroCard,'') <> '' Then 'B' " _
                                   & "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " _
                                   & " left (isnull('', '') + space(10),10) +  " _
                                   & " left (isnull('','') + space(20),20) +   " _
                                   & " left (isnull('','') + space(20),20) +  " _
                                   & " left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " _
                                   & " left (isnull(C.ResAddress1, '') + space(45),45) +  " _
                                   & " left (isnull(C.ResAddress2,'') + space(45),45) +  " _
                                   & " left (isnull(C.ResAddress3,'') + space(45),45) +  " _
                                   & " left (isnull(C.ResCity,'') + space(45),45) +  " _
                                   & " left (isnull('','') + space(45),45) +  " _
                                   & " left (isnull(C.ResPin,'') + space(6),6) + " _
                                   & " left (isnull(C.ResPhone1,'') + space(30),30) +  " _
                                   & " left (isnull(c.CellPhone, '') + space(30),30) +  " _
                                   & " left (isnull(C.EmailId, '') + space(50),50) +  " _
                                   & " left (isnull(c.OffCity, '') + space(80),80) +  " _
                                   & " left (isnull(C.OfficeAddress1, '') + space(45),45) +  " _
                                   & " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " _
                                   & " left (isnull(C.OfficeAddress3, '') + space(45),45) +  " _
                                   & " left (isnull(C.OffCity, '') + space(45),45) +  " _
                                   & " left (isnull('', '') + space(45),45) +  " _
                                   & " left (isnull(C.Offpin,'') + space(6),6) + " _
                                   & " left (isnull(C.OffPhone2, '') + space(30),30) as  Col1 " _
                                   & " From   Accounts a ,(select acno from  CBSTRN Group by acno )t " _
                                   & " left outer join JointNames j  " _
                                   & "  on t.acno = j.acno and isnull(j.status,0) <> 9  " _
                                   & "  left outer join Customer C on j.CustNo = c.code " _
                                   & "  left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " _
                                   & "  left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us' " _
                                   & "  where t.acno = a.acno and a.acno between " & pFAcno & " and " & pTAcno & "  " _
                                   & " and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  " _
                                   & " union all "

                ' IsSigWithCust decides whose details fill a signatory line (relation B). Both
                ' branches take the name and customer number from signatories.
                Dim bBank As New dBankParameters
                ' A new dBankParameters is created on every call, so the flag is read each time
                ' the query is built. Both branches continue the SQL after the joint-holder part's
                ' trailing union all, and the introducer part adds its own leading union all. A
                ' branch added here must not add its own union. The True branch inner-joins
                ' Customer on the signatory's CustNo, so a signatory with no matching Customer row
                ' gets no line. The Else branch instead needs the account's own customer row.
                If bBank.IsSigWithCust = True Then
                    ' Here the details and PAN come from the signatory's own Customer record,
                    ' matched on CustNo.
                    strsql = strsql + "  select Distinct left(isnull('INP','') + space(3),3) +    " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) + " _
                                    & " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " _
                                    & " left (isnull('000001','') + space(6),6)  +  " _
                                    & "  left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) + " _
                                    & "  Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) + " _
                                    & "  left (isnull('B','') + space(1),1) +  " _
                                    & " left (isnull(J.Name,'') + space(80),80)  +  " _
                                    & " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(j.custno,0)))),10) + " _
                                    & " left (isnull(C.FatherName, '') + space(80),80) +  " _
                                    & " left (isnull(O.Descr, '') + space(50),50) + " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +  " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +" _
                                    & " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + " _
                                    & " left (isnull(C.Sex,'') + space(1),1) +  " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) + " _
                                    & " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " _
                                    & "  when Isnull(c.ElectroCard,'') <> '' Then 'B' " _
                                    & "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " _
                                    & " left (isnull('', '') + space(10),10) +  " _
                                    & " left (isnull('','') + space(20),20) +   " _
                                    & " left (isnull('','') + space(20),20) +  " _
                                    & " left((isnull(c.pan,'')) + space(10),10) +  " _
                                    & " left (isnull(C.ResAddress1, '') + space(45),45) +  " _
                                    & " left (isnull(C.ResAddress2,'') + space(45),45) +  " _
                                    & " left (isnull(C.ResAddress3,'') + space(45),45) +  " _
                                    & " left (isnull(C.ResCity,'') + space(45),45) +  " _
                                    & " left (isnull('','') + space(45),45) +  " _
                                    & " left (isnull(C.ResPin,'') + space(6),6) + " _
                                    & " left (isnull(C.ResPhone1,'') + space(30),30) +  " _
                                    & " left (isnull(c.CellPhone, '') + space(30),30) +  " _
                                    & " left (isnull(C.EmailId, '') + space(50),50) +  " _
                                    & " left (isnull(c.OffCity, '') + space(80),80) +  " _
                                    & " left (isnull(C.OfficeAddress1, '') + space(45),45) +  " _
                                    & " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " _
                                    & " left (isnull(C.OfficeAddress3, '') + space(45),45) +  " _
                                    & " left (isnull(C.OffCity, '') + space(45),45) +  " _
                                    & " left (isnull('', '') + space(45),45) +  " _
                                    & " left (isnull(C.Offpin,'') + space(6),6) + " _
                                    & " left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " _
                                    & "  From   Accounts a ,(select acno from  CBSTRN Group by acno )t, " _
                                    & "  signatories j,Customer C  " _
                                    & "   left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " _
                                    & "   left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " _
                                    & "   where t.acno = a.acno and a.acno between " & pFAcno & " and " & pTAcno & "  " _
                                    & "  and j.CustNo = c.Code and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  "
                Else
                    ' In this branch the personal details and PAN come from the account's customer
                    ' (a.customernumber). The name and number still come from the signatory row.
                    ' Signatories with status 9 are skipped.
                    strsql = strsql + "  select Distinct left(isnull('INP','') + space(3),3) +    " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) + " _
                                    & " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " _
                                    & " left (isnull('000001','') + space(6),6)  +  " _
                                    & "  left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) + " _
                                    & "  Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) + " _
                                    & "  left (isnull('B','') + space(1),1) +  " _
                                    & " left (isnull(J.Name,'') + space(80),80)  +  " _
                                    & " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(j.custno,0)))),10) + " _
                                    & " left (isnull(C.FatherName, '') + space(80),80) +  " _
                                    & " left (isnull(O.Descr, '') + space(50),50) + " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +  " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +" _
                                    & " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + " _
                                    & " left (isnull(C.Sex,'') + space(1),1) +  " _
                                    & " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) + " _
                                    & " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " _
                                    & "  when Isnull(c.ElectroCard,'') <> '' Then 'B' " _
                                    & "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " _
                                    & " left (isnull('', '') + space(10),10) +  " _
                                    & " left (isnull('','') + space(20),20) +   " _
                                    & " left (isnull('','') + space(20),20) +  " _
                                    & " left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " _
                                    & " left (isnull(C.ResAddress1, '') + space(45),45) +  " _
                                    & " left (isnull(C.ResAddress2,'') + space(45),45) +  " _
                                    & " left (isnull(C.ResAddress3,'') + space(45),45) +  " _
                                    & " left (isnull(C.ResCity,'') + space(45),45) +  " _
                                    & " left (isnull('','') + space(45),45) +  " _
                                    & " left (isnull(C.ResPin,'') + space(6),6) + " _
                                    & " left (isnull(C.ResPhone1,'') + space(30),30) +  " _
                                    & " left (isnull(c.CellPhone, '') + space(30),30) +  " _
                                    & " left (isnull(C.EmailId, '') + space(50),50) +  " _
                                    & " left (isnull(c.OffCity, '') + space(80),80) +  " _
                                    & " left (isnull(C.OfficeAddress1, '') + space(45),45) +  " _
                                    & " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " _
                                    & " left (isnull(C.OfficeAddress3, '') + space(45),45) +  " _
                                    & " left (isnull(C.OffCity, '') + space(45),45) +  " _
                                    & " left (isnull('', '') + space(45),45) +  " _
                                    & " left (isnull(C.Offpin,'') + space(6),6) + " _
                                    & " left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " _
                                    & "  From   Accounts a ,(select acno from  CBSTRN Group by acno )t  " _
                                    & "  left outer join signatories j  on t.acno = j.acno  and isnull(j.status,0) <> 9  " _
                                    & "   ,Customer C  " _
                                    & "   left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " _
                                    & "   left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " _
                                    & "   where t.acno = a.acno and c.code = a.customernumber and a.acno between " & pFAcno & " and " & pTAcno & "  " _
                                    & "  and a.acno=j.acno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0  "
                End If


                ' Introducer lines get relation D. The range and status checks here apply to the
                ' introducing account a, found through IntroducedByAcno. The account number
                ' printed is t.acno, which is the introduced account taken from CBSTRN. The name
                ' comes from Introducer, and the personal details come from the introducing
                ' account's customer.
                strsql = strsql + "  union all  " _
                    & " select Distinct left(isnull('INP','') + space(3),3) +    " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) + " _
                   & " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " _
                   & " left (isnull('000001','') + space(6),6)  +  " _
                   & "  left((select isnull(BsrCode,'') from Branchmaster where code = a.branchcode) + space(7),7) + " _
                   & "  Right('00000000000000000000' + rtrim(ltrim(convert(char(20),t.acno))),20) + " _
                   & "  left (isnull('D','') + space(1),1) +  " _
                   & " left (isnull(J.Name,'') + space(80),80)  +  " _
                   & " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) + " _
                   & " left (isnull(C.FatherName, '') + space(80),80) +  " _
                   & " left (isnull(O.Descr, '') + space(50),50) + " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +  " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +" _
                   & " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + " _
                   & " left (isnull(C.Sex,'') + space(1),1) +  " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) + " _
                   & " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " _
                   & "  when Isnull(c.ElectroCard,'') <> '' Then 'B' " _
                   & "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " _
                   & " left (isnull('', '') + space(10),10) +  " _
                   & " left (isnull('','') + space(20),20) +   " _
                   & " left (isnull('','') + space(20),20) +  " _
                   & " left((isnull((select  IsNull(Pan,'') from Customer where code = a.customerNumber),'')) + space(10),10) +  " _
                   & " left (isnull(C.ResAddress1, '') + space(45),45) +  " _
                   & " left (isnull(C.ResAddress2,'') + space(45),45) +  " _
                   & " left (isnull(C.ResAddress3,'') + space(45),45) +  " _
                   & " left (isnull(C.ResCity,'') + space(45),45) +  " _
                   & " left (isnull('','') + space(45),45) +  " _
                   & " left (isnull(C.ResPin,'') + space(6),6) + " _
                   & " left (isnull(C.ResPhone1,'') + space(30),30) +  " _
                   & " left (isnull(c.CellPhone, '') + space(30),30) +  " _
                   & " left (isnull(C.EmailId, '') + space(50),50) +  " _
                   & " left (isnull(c.OffCity, '') + space(80),80) +  " _
                   & " left (isnull(C.OfficeAddress1, '') + space(45),45) +  " _
                   & " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " _
                   & " left (isnull(C.OfficeAddress3, '') + space(45),45) +  " _
                   & " left (isnull(C.OffCity, '') + space(45),45) +  " _
                   & " left (isnull('', '') + space(45),45) +  " _
                   & " left (isnull(C.Offpin,'') + space(6),6) + " _
                   & " left (isnull(C.OffPhone2, '') + space(30),30) as  Col1  " _
                   & "  From   Accounts a ,(select acno from  CBSTRN Group by acno )t " _
                   & "  left outer join Introducer j  on t.acno = j.acno " _
                   & "   ,Customer C  " _
                   & "   left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " _
                   & "   left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " _
                   & "   where c.code = a.customernumber and a.acno between " & pFAcno & " and " & pTAcno & "  " _
                   & " and a.acno=j.IntroducedByAcno and IsNull(a.Status,0) <> 9  and IsNull(a.Authorised,0)  = 0 " _
                   & "  union all  " _
                   & " select Distinct left(isnull('INP','') + space(3),3) +    " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) + " _
                   & " Right('0000' + rtrim(ltrim(convert(char(4),'" & pYear & "'))),4) + " _
                   & " left (isnull('000001','') + space(6),6)  +  " _
                   & "  left((select isnull(BsrCode,'') from Branchmaster where code = c.branchcode) + space(7),7) + " _
                   & "  Right('00000000000000000000' + rtrim(ltrim(convert(char(20),j.acno))),20) + " _
                   & "  left (isnull('E','') + space(1),1) +  " _
                   & " left (isnull(C.Name,'') + space(80),80)  +  " _
                   & " Right('0000000000' + rtrim(ltrim(convert(char(10),isnull(c.code,0)))),10) + " _
                   & " left (isnull(C.FatherName, '') + space(80),80) +  " _
                   & " left (isnull(O.Descr, '') + space(50),50) + " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),day(Isnull(c.BirthDate,''))))),2) +  " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),month(IsNull(c.BirthDate,''))))),2) +" _
                   & " Right('0000' + rtrim(ltrim(convert(char(4),year(IsNull(c.BirthDate,''))))),4) + " _
                   & " left (isnull(C.Sex,'') + space(1),1) +  " _
                   & " Right('00' + rtrim(ltrim(convert(char(2),IsNull(co.shortcode,'')))),2) + " _
                   & " Isnull(case when Isnull(c.PassportNumber,'') <> '' then 'A' " _
                   & "  when Isnull(c.ElectroCard,'') <> '' Then 'B' " _
                   & "  When Isnull(c.pan,'') <> '' then 'C' end, 'Z')  + " _
                   & " left (isnull('', '') + space(10),10) +  " _
                   & " left (isnull('','') + space(20),20) +   " _
                   & " left (isnull('','') + space(20),20) +  " _
                   & " left (IsNull(Pan,'') + space(10),10) +  " _
                   & " left (isnull(C.ResAddress1, '') + space(45),45) +  " _
                   & " left (isnull(C.ResAddress2,'') + space(45),45) +  " _
                   & " left (isnull(C.ResAddress3,'') + space(45),45) +  " _
                   & " left (isnull(C.ResCity,'') + space(45),45) +  " _
                   & " left (isnull('','') + space(45),45) +  " _
                   & " left (isnull(C.ResPin,'') + space(6),6) + " _
                   & " left (isnull(C.ResPhone1,'') + space(30),30) +  " _
                   & " left (isnull(c.CellPhone, '') + space(30),30) +  " _
                   & " left (isnull(C.EmailId, '') + space(50),50) +  " _
                   & " left (isnull(c.OffCity, '') + space(80),80) +  " _
                   & " left (isnull(C.OfficeAddress1, '') + space(45),45) +  " _
                   & " left (isnull(C.OfficeAddress2,'') + space(45),45) +  " _
                   & " left (isnull(C.OfficeAddress3, '') + space(45),45) +  " _
                   & " left (isnull(C.OffCity, '') + space(45),45) +  " _
                   & " left (isnull('', '') + space(45),45) +  " _
                   & " left (isnull(C.Offpin,'') + space(6),6) + " _
                   & " left (isnull(C.OffPhone2, '') + space(30),30) as  Col1 " _
                   & " From (select acno from  CBSTRN Group by acno ) t  " _
                   & "  inner join (select s.acno,m.custno from SuretyAccount s,suretymaster m where s.SuretyCode =m.Auto and s.status <> 9 and m.status <> 9) j " _
                   & " on t.acno = j.acno  ,Customer C  " _
                   & "   left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us'  " _
                   & "   left outer join Country co  on c.Country =co.code and co.LangId = 'en-Us'  " _
                   & "   where c.code = j.Custno and j.acno between " & pFAcno & " and " & pTAcno & "  " _
                   & " and j.acno in(select Acno from accounts where IsNull(Status,0) <> 9 and IsNull(Authorised,0)  = 0 ) ) z "

            End If

            ' Creates and fills the work table. Both reads below depend on it.
            ExecuteQuery(strsql, True, 180)

            ' Worked trace for Oracle: Auto 7 gives ' 00000' || '7', which is seven characters.
            ' Reading from position 2 yields 000007. Auto 123456 gives twelve characters, and
            ' reading from position 7 yields 123456. In both dialects, 1016 is only an upper
            ' length bound, since substr and substring stop at the end of the string. This
            ' statement is not run here; it is kept in strsql for the final read.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The stored Col1 carries a fixed placeholder in positions 10 to 15. This select
                ' keeps characters 1 to 9 (file type, month, year), puts the row's Auto value
                ' there zero-padded to six digits, and appends Col1 from position 16 on. For
                ' example, Auto 42 becomes 000042.
                strsql = "select substr(col1,1,9) || " _
                       & "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 ) " _
                       & "    || substr(col1,16,1016) " _
                       & "from " & TempTable & " "
            Else
                ' This is the same splice for SQL Server. Right(...,6) keeps only the last six
                ' digits, so Auto 1000000 would print as 000000. A fully filled Col1 is 1017
                ' characters, and so is the spliced line: 9 + 6 + 1002.
                strsql = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)   + substring(col1,16,1016) from " & TempTable & " "
            End If


            ' Each substring is (start, length), and every field starts where the previous one
            ' ends. For example, csvAcNo covers characters 23 to 42, so csvRelation is character
            ' 43 and csvAcName starts at 44. Because dtCSV is ByRef, assigning it replaces the
            ' caller's table. When the argument is omitted, the breakdown is read and then
            ' dropped. This read takes place before the numbered lines are read.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The breakdown reads the stored Col1, not the numbered line. So csvFileCode shows
                ' the placeholder, and the line number is only in LineNumber. The table is named
                ' here directly and has to match TempTable.
                dtCSV = OpenDataTable(" select substr(col1,1,3) as csvFileType, " _
                                        & " substr(col1,4,2) as cstMonth, " _
                                        & " substr(col1,6,4) as csvYear, " _
                                & " Auto as LineNumber, " _
                                & " substr(col1,10,6) as csvFileCode, " _
                                & " substr(col1,16,7) as csvBSRCode, " _
                                & " substr(col1,23,20) as csvAcNo, " _
                                & " substr(col1,43,1) as csvRelation, " _
                                & " substr(col1,44,80) as csvAcName, " _
                                & " substr(col1,124,10) as csvCustNo, " _
                                & " substr(col1,134,80) as csvFatherName, " _
                                & " substr(col1,214,50) as csvOccupation, " _
                                & " substr(col1,264,8) as csvBdate, " _
                                & " substr(col1,272,1) as csvGender, " _
                                & " substr(col1,273,2) as csvNationality, " _
                                & " substr(col1,275,1) as csvIdType, " _
                                & " substr(col1,276,10) as csvIdNumber , " _
                                & " substr(col1,286,20) as csvAuthority , " _
                                & " substr(col1,306,20) as csvPlace , " _
                                & " substr(col1,326,10) as csvPan , " _
                                & " substr(col1,336,45) as csvAdd1 , " _
                                & " substr(col1,381,45) as csvAdd2 , " _
                                & " substr(col1,426,45) as csvAdd3 , " _
                                & " substr(col1,471,45) as csvAdd4 , " _
                                & " substr(col1,516,45) as csvAdd5 , " _
                                & " substr(col1,561,6) as csvPin , " _
                                & " substr(col1,567,30) as csvPhone , " _
                                & " substr(col1,597,30) as csvCell , " _
                                & " substr(col1,627,50) as csvEmail , " _
                                & " substr(col1,677,80) as csvPlaceOfWork , " _
                                & " substr(col1,757,45) as csvSecAdd1 , " _
                                & " substr(col1,802,45) as csvSecAdd2 , " _
                                & " substr(col1,847,45) as csvSecAdd3 , " _
                                & " substr(col1,892,45) as csvSecAdd4 , " _
                                & " substr(col1,937,45) as csvSecAdd5 , " _
                                & " substr(col1,982,6) as csvSecPin , " _
                                & " substr(col1,988,30) as csvSecPhone  " _
                              & " from CBSINP ", "", True)

            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then

                ' When the CTRCSVTYPE setting is "2", the breakdown is the same but leaves out
                ' csvFileCode. Appending "" turns a missing setting into an empty string, so
                ' ToUpper does not fail. This test is reached only for non-Oracle databases.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " _
                                        & " substring(col1,4,2) as cstMonth, " _
                                        & " substring(col1,6,4) as csvYear, " _
                                & " Auto as LineNumber, " _
                                & " substring(col1,16,7) as csvBSRCode, " _
                                & " substring(col1,23,20) as csvAcNo, " _
                                & " substring(col1,43,1) as csvRelation, " _
                                & " substring(col1,44,80) as csvAcName, " _
                                & " substring(col1,124,10) as csvCustNo, " _
                                & " substring(col1,134,80) as csvFatherName, " _
                                & " substring(col1,214,50) as csvOccupation, " _
                                & "  substring(col1,264,8) as csvBdate, " _
                                & " substring(col1,272,1) as csvGender, " _
                                & " substring(col1,273,2) as csvNationality, " _
                                & " substring(col1,275,1) as csvIdType, " _
                                & " substring(col1,276,10) as csvIdNumber , " _
                                & " substring(col1,286,20) as csvAuthority , " _
                                & " substring(col1,306,20) as csvPlace , " _
                                & " substring(col1,326,10) as csvPan , " _
                                & " substring(col1,336,45) as csvAdd1 , " _
                                & " substring(col1,381,45) as csvAdd2 , " _
                                & " substring(col1,426,45) as csvAdd3 , " _
                                & " substring(col1,471,45) as csvAdd4 , " _
                                & " substring(col1,516,45) as csvAdd5 , " _
                                & " substring(col1,561,6) as csvPin , " _
                                & " substring(col1,567,30) as csvPhone , " _
                                & " substring(col1,597,30) as csvCell , " _
                                & " substring(col1,627,50) as csvEmail , " _
                                & " substring(col1,677,80) as csvPlaceOfWork , " _
                                & " substring(col1,757,45) as csvSecAdd1 , " _
                                & " substring(col1,802,45) as csvSecAdd2 , " _
                                & " substring(col1,847,45) as csvSecAdd3 , " _
                                & " substring(col1,892,45) as csvSecAdd4 , " _
                                & " substring(col1,937,45) as csvSecAdd5 , " _
                                & " substring(col1,982,6) as csvSecPin , " _
                                & " substring(col1,988,30) as csvSecPhone  " _
                              & " from CBSINP ", "", True)

            Else

                ' This is the default SQL Server breakdown, used when CTRCSVTYPE is anything other
                ' than "2". As in the Oracle breakdown, csvFileCode holds the fixed text 000001
                ' stored in characters 10 to 15, not the line number, which is only in LineNumber.
                ' For example, a row begins with INP, then the two-digit month and four-digit
                ' year, then 000001, then the seven-character BSR code from position 16.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " _
                                        & " substring(col1,4,2) as cstMonth, " _
                                        & " substring(col1,6,4) as csvYear, " _
                                & " Auto as LineNumber, " _
                                & " substring(col1,10,6) as csvFileCode, " _
                                & " substring(col1,16,7) as csvBSRCode, " _
                                & " substring(col1,23,20) as csvAcNo, " _
                                & " substring(col1,43,1) as csvRelation, " _
                                & " substring(col1,44,80) as csvAcName, " _
                                & " substring(col1,124,10) as csvCustNo, " _
                                & " substring(col1,134,80) as csvFatherName, " _
                                & " substring(col1,214,50) as csvOccupation, " _
                                & "  substring(col1,264,8) as csvBdate, " _
                                & " substring(col1,272,1) as csvGender, " _
                                & " substring(col1,273,2) as csvNationality, " _
                                & " substring(col1,275,1) as csvIdType, " _
                                & " substring(col1,276,10) as csvIdNumber , " _
                                & " substring(col1,286,20) as csvAuthority , " _
                                & " substring(col1,306,20) as csvPlace , " _
                                & " substring(col1,326,10) as csvPan , " _
                                & " substring(col1,336,45) as csvAdd1 , " _
                                & " substring(col1,381,45) as csvAdd2 , " _
                                & " substring(col1,426,45) as csvAdd3 , " _
                                & " substring(col1,471,45) as csvAdd4 , " _
                                & " substring(col1,516,45) as csvAdd5 , " _
                                & " substring(col1,561,6) as csvPin , " _
                                & " substring(col1,567,30) as csvPhone , " _
                                & " substring(col1,597,30) as csvCell , " _
                                & " substring(col1,627,50) as csvEmail , " _
                                & " substring(col1,677,80) as csvPlaceOfWork , " _
                                & " substring(col1,757,45) as csvSecAdd1 , " _
                                & " substring(col1,802,45) as csvSecAdd2 , " _
                                & " substring(col1,847,45) as csvSecAdd3 , " _
                                & " substring(col1,892,45) as csvSecAdd4 , " _
                                & " substring(col1,937,45) as csvSecAdd5 , " _
                                & " substring(col1,982,6) as csvSecPin , " _
                                & " substring(col1,988,30) as csvSecPhone  " _
                              & " from CBSINP ", "", True)

            End If

            ' At this point strsql holds the numbering select set above, not the build query. The
            ' result is one numbered line per row of the work table.
            GetCBSINP = OpenDataTable(strsql, "", True)

            ' Returns the table assigned to GetCBSINP just above and skips the Catch on this path.
            Exit Function
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError with this function's name, including a
            ' pDate that CDate cannot convert.
            Throw LANVOVEXError(ex, "GetCBSINP", gModuleName, True)
        End Try

    End Function

#End Region

End Class
