' Builds fixed-width text records for a periodic CBS extract, on either Oracle or SQL Server.
' GetCBSLPE writes one 894-character line per qualifying account into working table CBSLPE, then
' returns those lines with a running line number spliced in, and can also hand back the same data
' split into named fields. GetCBSCBA builds 705-character control lines in working table CBSCBA.
' On SQL Server those control lines include row counts of CBSLPE and other CBS tables, so
' GetCBSLPE must have run first. Both methods share the TempTable member and branch on DBType and
' getBankNature to pick the SQL dialect and filters.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Configuration
Imports System.Data.OracleClient
Imports System.Web
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums

Partial Public Class dCashTransfer
    Inherits clsCommon
#Region "BSR"
    ''' <summary>
    ''' Returns one unnamed column holding a line per distinct account. An account qualifies if it
    ''' has a CBSTRN row, its acno lies between pFAcno and pTAcno inclusive, its status is not 9,
    ''' Authorised is 0 (nulls count as 0), and it has a matching customer and branch. Constitution
    ''' is left-joined, so a customer without one still appears. dtCSV receives the same rows split
    ''' by character position.
    ''' </summary>
    Public Function GetCBSLPE(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Try
            ' GetMonYearForDate returns year and month joined by '|'. The split takes index 0 as
            ' the year and index 1 as the month, so it depends on that order. A pDate that CDate
            ' cannot convert throws, and the Catch below rethrows it.
            Dim sDate As String = GetMonYearForDate(CDate(pDate))
            Dim sarr As Object = Split(sDate, "|")
            Dim ctlYear As String = sarr(0)
            Dim ctlMonth As String = sarr(1)
            Dim strSQL As String
            ' TempTable holds this call's working table name. Both CREATE TABLE AS and SELECT INTO
            ' fail if the table already exists, so DeleteDummyTable clears any CBSLPE left by an
            ' earlier call before the build.
            TempTable = "CBSLPE"
            DeleteDummyTable(TempTable)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' In the Oracle path, DISTINCT in the inner query collapses repeated CBSTRN rows
                ' per account, and ROWNUM on the outer query numbers the surviving rows from 1 as
                ' Auto. A number is zero-padded by prefixing a zero string and keeping the last N
                ' characters, so acno 12345 becomes fifteen zeros followed by 12345. The month is
                ' padded in VB, so 3 becomes '03'. A null registration day, month or year becomes
                ' '00', '00' or '0000'. The CASE takes the first matching description, so text
                ' containing both 'Firm' and 'Trust' yields 'B'; no match gives 'Z'.
                strSQL = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, Col1 from (select distinct " &
                " 'LPE' ||  " &
                 "'" & Right("00" & ctlMonth, 2) & "' ||  " &
                 Right("0000" & ctlYear, 4) & " || " &
                " '000001' || " &
                    " substr(b.BSRCode || rpad(' ',7,' '),1,7) || " &
                    " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " &
                    " 'A' || " &
                    " substr(c.Name || rpad(' ',80,' '),1,80) || " &
                    " substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))))-9 ) || " &
                    " substr(' ' || rpad(' ',50,' '),1,50) || " &
                    " NVL(to_char(c.RegistrationDate,'DD'),'00') ||    " &
                    " NVL(to_char(c.RegistrationDate,'MM'),'00') ||    " &
                    " NVL(to_char(c.RegistrationDate,'YYYY'),'0000') ||   " &
                    " NVL(case when  co.descr Like '%Sole Proprietorship%' then 'A' " &
                    " when  co.descr like '%Firm%' then 'B' " &
                    " when  co.descr like '%HUF%' then 'C' " &
                    " when  co.descr like '%Private Ltd Company%' then 'D'  " &
                    " when  co.descr like '%Public ltd Company%' then 'E' " &
                    " when  co.descr like '%Society%' then 'F' " &
                    " when  co.descr like '%Association%' then 'G' " &
                    " when  co.descr like '%Trust%' then 'H' " &
                    " when  co.descr like '%Liquidator%' then 'I' " &
                    " end ,'Z') || " &
                    " substr(c.RegistrationNo || rpad(' ',20,' '),1,20) || " &
                    " substr(' ' || rpad(' ',20,' '),1,20) || " &
                    " substr(c.PlaceRegistration || rpad(' ',20,' '),1,20) || " &
                    " substr(c.pan || rpad(' ',10,' '),1,10) || " &
                    " substr(c.ResAddress1 || rpad(' ',45,' '),1,45) || " &
                    " substr(c.ResAddress2 || rpad(' ',45,' '),1,45) || " &
                    " substr(c.ResAddress3 || rpad(' ',45,' '),1,45) || " &
                    " substr(c.ResCity || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) || " &
                    " substr(C.ResPhone1 || rpad(' ',30,' '),1,30) || " &
                    " substr(C.ResFax || rpad(' ',30,' '),1,30) || " &
                    " substr(C.EmailID || rpad(' ',50,' '),1,50) || " &
                    " substr(c.OfficeAddress1 || rpad(' ',45,' '),1,45) || " &
                    " substr(c.OfficeAddress2 || rpad(' ',45,' '),1,45) || " &
                    " substr(c.OfficeAddress3 || rpad(' ',45,' '),1,45) || " &
                    " substr(c.OffCity || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.OffPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.OffPin as varchar2(6)))))-5 ) || " &
                    " substr(c.offphone2 || rpad(' ',30,' '),1,30) || " &
                    " substr(c.OffFax || rpad(' ',30,' '),1,30) as Col1 " &
            " from CBSTRN t, Accounts a,Branchmaster B,Customer c" &
            " Left Outer Join Constitution co on co.code = c.Constitution " &
            " where t.acno = a.acno and " &
            " c.code = a.customerNumber" &
            " And a.acno between " & pFAcno & " and " & pTAcno &
            " and NVL(a.status,0) <> 9 and NVL(a.Authorised,0) = 0  " &
            " and a.branchcode = b.code ) "
            Else
                ' On SQL Server, bank nature 20 keeps the same field widths with two differences.
                ' It takes the constitution letter directly from co.constType, defaulting to 'Z'.
                ' It also writes eight spaces when RegistrationDate is null. Other natures derive
                ' the letter from the description, as the Oracle path does.
                If getBankNature() = 20 Then
                    ' SELECT … INTO creates the table, and IDENTITY numbers its rows from 1 as
                    ' Auto. Right('000…' + value, n) zero-pads numbers, so customer code 42
                    ' becomes '0000000042'. left(isnull(x,'') + space(n), n) pads or truncates
                    ' text to exactly n characters, so a null name becomes 80 spaces.
                    strSQL = "select distinct IDENTITY(int, 1,1) AS Auto," &
                " left(isnull('LPE','') + space(3),3)   " &
                  " +  Right('00' + rtrim(ltrim(convert(char(2),'" & ctlMonth & "'))),2) + " &
                  " Right('0000' + rtrim(ltrim(convert(char(4),'" & ctlYear & "'))),4)" &
                " +  left(isnull('000001','') + space(6),6) " &
                    " +    " &
                    " left (isnull(b.BsrCode,'') + space(7),7) +   " &
                    " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20)" &
                    " +  left(isnull('A','') + space(1),1) +    " &
                    " left(isnull(c.Name,'') + space(80),80) +    " &
                    " Right('0000000000' + rtrim(ltrim(convert(char(10),C.code))),10) + " &
                    " left(isnull('','') + space(50),50) +   " &
                    " case when c.RegistrationDate is null then space(8) else " &
                    " Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(c.RegistrationDate)),'')      )),2) + " &
                    " Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(c.RegistrationDate)),'')  )),2) + " &
                    " Right('0000' + rtrim(ltrim(isnull(convert(char(4),year(c.RegistrationDate)),'')  )),4) end + " &
                    " isnull(co.constType,'Z') + " &
                    " left(isnull(c.RegistrationNo,'') + space(20),20) +   " &
                    " left(isnull('','') + space(20),20) +   " &
                    " left(isnull(c.PlaceRegistration,'') + space(20),20) +   " &
                    " left(isnull(c.pan,'') + space(10),10) +   " &
                    " left(isnull(c.ResAddress1,'') + space(45),45) +  " &
                    " left(isnull(c.ResAddress2,'') + space(45),45) +   " &
                    " left(isnull(c.ResAddress3,'') + space(45),45) +   " &
                    " left(isnull(c.ResCity,'') + space(45),45) +   " &
                    " left(isnull('','') + space(45),45) +   " &
                    " Right('000000' + rtrim(ltrim(convert(char(6),isnull(C.ResPin,'')))),6) + " &
                    " left(isnull(c.ResPhone1,'') + space(30),30) +   " &
                    " left(isnull(c.ResFax,'') + space(30),30) +   " &
                    " left(isnull(c.EmailID,'') + space(50),50) +   " &
                    " left(isnull(c.OfficeAddress1,'') + space(45),45) +  " &
                    " left(isnull(c.OfficeAddress2,'') + space(45),45) +   " &
                    " left(isnull(c.OfficeAddress3,'') + space(45),45) +   " &
                    " left(isnull(c.OffCity,'') + space(45),45) +   " &
                    " left(isnull('','') + space(45),45) +   " &
                    " Right('000000' + rtrim(ltrim(convert(char(6),isnull(C.offPin,'')))),6) + " &
                    " left(isnull(c.offphone2,'') + space(30),30) +   " &
                    " left(isnull(c.OffFax,'') + space(30),30) as Col1 " &
            " Into " & TempTable &
            "  from CBSTRN t, Accounts a,Branchmaster B,Customer c" &
            " Left Outer Join Constitution co on co.code = c.Constitution " &
            " where t.acno = a.acno and " &
            " c.code = a.customerNumber" &
            " And a.acno between " & pFAcno & " and " & pTAcno & " and IsNull(a.status,0) <> 9 and IsNull(a.Authorised,0) = 0 " &
            "  and a.branchcode = b.code "
                Else
                    ' Here each registration date part passes through isnull and then Right('00'…,
                    ' 2) or Right('0000'…, 4). A null date therefore yields '00000000' rather than
                    ' the eight spaces used for bank nature 20.
                    strSQL = "select distinct IDENTITY(int, 1,1) AS Auto," &
                    " left(isnull('LPE','') + space(3),3)   " &
                  " +  Right('00' + rtrim(ltrim(convert(char(2),'" & ctlMonth & "'))),2) + " &
                  " Right('0000' + rtrim(ltrim(convert(char(4),'" & ctlYear & "'))),4)" &
                    " +  left(isnull('000001','') + space(6),6) " &
                        " +    " &
                        " left (isnull(b.BsrCode,'') + space(7),7) +   " &
                        " Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20)" &
                        " +  left(isnull('A','') + space(1),1) +    " &
                        " left(isnull(c.Name,'') + space(80),80) +    " &
                        " Right('0000000000' + rtrim(ltrim(convert(char(10),C.code))),10) + " &
                        " left(isnull('','') + space(50),50) +   " &
                        " Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(c.RegistrationDate)),'')      )),2) + " &
                        " Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(c.RegistrationDate)),'')  )),2) + " &
                        " Right('0000' + rtrim(ltrim(isnull(convert(char(4),year(c.RegistrationDate)),'')  )),4) + " &
                " isnull(case when  co.descr Like '%Sole Proprietorship%' then 'A' " &
                " when  co.descr like '%Firm%' then 'B' " &
                " when  co.descr like '%HUF%' then 'C' " &
                " when  co.descr like '%Private Ltd Company%' then 'D'  " &
                " when  co.descr like '%Public ltd Company%' then 'E' " &
                " when  co.descr like '%Society%' then 'F' " &
                " when  co.descr like '%Association%' then 'G' " &
                " when  co.descr like '%Trust%' then 'H' " &
                " when  co.descr like '%Liquidator%' then 'I' " &
                " end ,'Z') + " &
                        " left(isnull(c.RegistrationNo,'') + space(20),20) +   " &
                        " left(isnull('','') + space(20),20) +   " &
                        " left(isnull(c.PlaceRegistration,'') + space(20),20) +   " &
                        " left(isnull(c.pan,'') + space(10),10) +   " &
                        " left(isnull(c.ResAddress1,'') + space(45),45) +  " &
                        " left(isnull(c.ResAddress2,'') + space(45),45) +   " &
                        " left(isnull(c.ResAddress3,'') + space(45),45) +   " &
                        " left(isnull(c.ResCity,'') + space(45),45) +   " &
                        " left(isnull('','') + space(45),45) +   " &
                        " Right('000000' + rtrim(ltrim(convert(char(6),isnull(C.ResPin,'')))),6) + " &
                        " left(isnull(c.ResPhone1,'') + space(30),30) +   " &
                        " left(isnull(c.ResFax,'') + space(30),30) +   " &
                        " left(isnull(c.EmailID,'') + space(50),50) +   " &
                        " left(isnull(c.OfficeAddress1,'') + space(45),45) +  " &
                        " left(isnull(c.OfficeAddress2,'') + space(45),45) +   " &
                        " left(isnull(c.OfficeAddress3,'') + space(45),45) +   " &
                        " left(isnull(c.OffCity,'') + space(45),45) +   " &
                        " left(isnull('','') + space(45),45) +   " &
                        " Right('000000' + rtrim(ltrim(convert(char(6),isnull(C.offPin,'')))),6) + " &
                        " left(isnull(c.offphone2,'') + space(30),30) +   " &
                        " left(isnull(c.OffFax,'') + space(30),30) as Col1 " &
                " Into " & TempTable &
                "  from CBSTRN t, Accounts a,Branchmaster B,Customer c" &
                " Left Outer Join Constitution co on co.code = c.Constitution " &
                " where t.acno = a.acno and " &
                " c.code = a.customerNumber" &
                " And a.acno between " & pFAcno & " and " & pTAcno & " and IsNull(a.status,0) <> 9 and IsNull(a.Authorised,0) = 0 " &
                "  and a.branchcode = b.code "
                End If
                ' For bank natures 11 and 20, the WHERE clause keeps only accounts with at least
                ' one signatories row whose status is not 9. This text is appended only to the SQL
                ' Server statement, so the Oracle query is never narrowed this way.
                If getBankNature() = 11 OrElse getBankNature() = 20 Then
                    strSQL = strSQL & "  and a.acno in(select acno from signatories where isnull(status,0) <> 9 ) "
                End If
            End If
            ' Runs the statement that creates and fills CBSLPE. Every later query in this method
            ' reads that table.
            ExecuteQuery(strSQL, True, 180)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Rebuilds each line by replacing positions 10–15, which hold the '000001'
                ' placeholder, with Auto zero-padded to six digits; Auto 27 gives '000027'.
                ' Positions 1–9 (type, month, year) and position 16 onward are kept, so the line
                ' stays 894 characters long.
                strSQL = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )   || substr(col1,16,893) from " & TempTable & " "
            Else
                ' Does the same splice in SQL Server syntax: positions 1–9, then Auto padded to
                ' six digits, then position 16 onward.
                strSQL = "select substring(col1,1,9) + Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)   + substring(col1,16,893) from " & TempTable & " "
            End If

            ' The offsets here must match the widths used in the build. For example, account
            ' number is 23–42, name is 44–123, PAN is 253–262 and office fax is 865–894. Widening
            ' any field shifts every later offset here and in the splice. This reads the unspliced
            ' CBSLPE, so csvFileCode always shows the '000001' placeholder, while LineNumber
            ' carries Auto.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " _
                & " subStr(col1,4,2) as cstMonth, " _
                & " subStr(col1,6,4) as csvYear, " _
                & " Auto as LineNumber, " _
                & " subStr(col1,10,6) as csvFileCode, " _
                & " subStr(col1,16,7) as csvBSRCode, " _
                & " subStr(col1,23,20) as csvAcNo, " _
                & " subStr(col1,43,1) as csvRelation, " _
                & " subStr(col1,44,80) as csvAcName, " _
                & " subStr(col1,124,10) as csvCustNo, " _
                & " subStr(col1,134,50) as csvOccupation, " _
                & " subStr(col1,184,8) as csvRegdate, " _
                & " subStr(col1,192,1) as csvTypeOfConst, " _
                & " subStr(col1,193,20) as csvRegNo, " _
                & " subStr(col1,213,20) as csvRegAuthority, " _
                & " subStr(col1,233,20) as csvRegPlace, " _
                & " subStr(col1,253,10) as csvPAN, " _
                & " subStr(col1,263,45) as csvAdd1, " _
                & " subStr(col1,308,45) as csvAdd2, " _
                & " subStr(col1,353,45) as csvAdd3, " _
                & " subStr(col1,398,45) as csvAdd4, " _
                & " subStr(col1,443,45) as csvAdd5, " _
                & " subStr(col1,488,6) as csvPin, " _
                & " subStr(col1,494,30) as csvPhone, " _
                & " subStr(col1,524,30) as csvFAx, " _
                & " subStr(col1,554,50) as csvEmail, " _
                & " subStr(col1,604,45) as csvSecAdd1, " _
                & " subStr(col1,649,45) as csvSecAdd2, " _
                & " subStr(col1,694,45) as csvSecAdd3, " _
                & " subStr(col1,739,45) as csvSecAdd4, " _
                & " subStr(col1,784,45) as csvSecAdd5, " _
                & " subStr(col1,829,6) as csvSecPin, " _
                & " subStr(col1,835,30) as csvSecPhone, " _
                & " subStr(col1,865,30) as csvSecFax " _
                & " from CBSLPE ", "", True)
            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                ' This branch is reached only on SQL Server, when setting CTRCSVTYPE equals '2'.
                ' It returns the same slices but without the csvFileCode column. Appending ""
                ' turns a missing setting into an empty string, so ToUpper never runs on Nothing.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " _
                & " substring(col1,4,2) as cstMonth, " _
                & " substring(col1,6,4) as csvYear, " _
                & " Auto as LineNumber, " _
                & " substring(col1,16,7) as csvBSRCode, " _
                & " substring(col1,23,20) as csvAcNo, " _
                & " substring(col1,43,1) as csvRelation, " _
                & " substring(col1,44,80) as csvAcName, " _
                & " substring(col1,124,10) as csvCustNo, " _
                & " substring(col1,134,50) as csvOccupation,  " _
                & " substring(col1,184,8) as csvRegdate, " _
                & " substring(col1,192,1) as csvTypeOfConst, " _
                & " substring(col1,193,20) as csvRegNo, " _
                & " substring(col1,213,20) as csvRegAuthority, " _
                & " substring(col1,233,20) as csvRegPlace, " _
                & " substring(col1,253,10) as csvPAN, " _
                & " substring(col1,263,45) as csvAdd1, " _
                & " substring(col1,308,45) as csvAdd2, " _
                & " substring(col1,353,45) as csvAdd3, " _
                & " substring(col1,398,45) as csvAdd4, " _
                & " substring(col1,443,45) as csvAdd5, " _
                & " substring(col1,488,6) as csvPin, " _
                & " substring(col1,494,30) as csvPhone, " _
                & " substring(col1,524,30) as csvFAx, " _
                & " substring(col1,554,50) as csvEmail, " _
                & " substring(col1,604,45) as csvSecAdd1, " _
                & " substring(col1,649,45) as csvSecAdd2, " _
                & " substring(col1,694,45) as csvSecAdd3, " _
                & " substring(col1,739,45) as csvSecAdd4, " _
                & " substring(col1,784,45) as csvSecAdd5, " _
                & " substring(col1,829,6) as csvSecPin, " _
                & " substring(col1,835,30) as csvSecPhone, " _
                & " substring(col1,865,30) as csvSecFax " _
                & " from CBSLPE ", "", True)

            Else
                ' Default SQL Server split, with the same column set as the Oracle branch,
                ' csvFileCode included.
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
                & " substring(col1,134,50) as csvOccupation,  " _
                & " substring(col1,184,8) as csvRegdate, " _
                & " substring(col1,192,1) as csvTypeOfConst, " _
                & " substring(col1,193,20) as csvRegNo, " _
                & " substring(col1,213,20) as csvRegAuthority, " _
                & " substring(col1,233,20) as csvRegPlace, " _
                & " substring(col1,253,10) as csvPAN, " _
                & " substring(col1,263,45) as csvAdd1, " _
                & " substring(col1,308,45) as csvAdd2, " _
                & " substring(col1,353,45) as csvAdd3, " _
                & " substring(col1,398,45) as csvAdd4, " _
                & " substring(col1,443,45) as csvAdd5, " _
                & " substring(col1,488,6) as csvPin, " _
                & " substring(col1,494,30) as csvPhone, " _
                & " substring(col1,524,30) as csvFAx, " _
                & " substring(col1,554,50) as csvEmail, " _
                & " substring(col1,604,45) as csvSecAdd1, " _
                & " substring(col1,649,45) as csvSecAdd2, " _
                & " substring(col1,694,45) as csvSecAdd3, " _
                & " substring(col1,739,45) as csvSecAdd4, " _
                & " substring(col1,784,45) as csvSecAdd5, " _
                & " substring(col1,829,6) as csvSecPin, " _
                & " substring(col1,835,30) as csvSecPhone, " _
                & " substring(col1,865,30) as csvSecFax " _
                & " from CBSLPE ", "", True)

            End If
            ' Returns the spliced lines from the query built above. The Finally block is empty, so
            ' CBSLPE is not dropped here. It stays available for GetCBSCBA's row count until the
            ' next call clears it through DeleteDummyTable.
            Return OpenDataTable(strSQL, "", True)

        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with the method and module names.
            Throw LANVOVEXError(ex, "GetCBSLPE", gModuleName, True)
        Finally
        End Try
    End Function
#End Region
#Region "BSR CBA REPORT"
    ''' <summary>
    ''' Builds 705-character control lines, one per row of the join, and numbers them in positions
    ''' 4–11. On Oracle, most later fields are filled with spaces. On SQL Server, the address, the
    ''' counts and the other fields come from branchmaster and the CBS working tables, and the bank
    ''' name comes from objHeader.
    ''' </summary>
    Public Function GetCBSCBA(ByVal pDate As Object, ByVal pRepTyp As String, ByVal pRep As String, ByVal pOpr As String, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        ' This is created before the Try, so a failure here is not wrapped by LANVOVEXError. Its
        ' ClientName1 supplies the bank name only on SQL Server.
        Dim objHeader As Solroza.General.NewHeader = New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        Try
            ' Same year|month split as in GetCBSLPE: index 0 is the year and index 1 is the month.
            Dim sDate As String = GetMonYearForDate(CDate(pDate))
            Dim sarr As Object = Split(sDate, "|")
            Dim ctlYear As String = sarr(0)
            Dim ctlMonth As String = sarr(1)
            Dim strSQL As String
            ' A leftover CBSCBA would make the CREATE or SELECT INTO fail, so it is removed before
            ' the build.
            TempTable = "CBSCBA"
            DeleteDummyTable(TempTable)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle layout: 'CBA', an eight-digit '00000001' placeholder, 'CTL', the month
                ' and year, an 80-character bank name and a one-letter flag ('A' here, 'D' on SQL
                ' Server). After those come RBICode padded to 7, ten 'x' characters, the fixed
                ' flags 'N', 'N', 'P' and '1', and space-filled fields for addresses and counts.
                ' BankParameters and BankMaster are joined without a condition, so CBSCBA gets one
                ' row per pair of their rows.
                strSQL = "  Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto," &
                " 'CBA' || " &
                " '00000001' || " &
                " 'CTL' ||  " &
                 "'" & Right("00" & ctlMonth, 2) & "' ||  " &
                 Right("0000" & ctlYear, 4) & " || " &
                 " substr(Bm.BankName || rpad(' ',80,' '),1,80) || " &
                  " 'A' ||   " &
                   " substr(b.RBICode || rpad(' ',7,' '),1,7) || " &
                   " 'xxxxxxxxxx' || " &
                    " substr(' ' || rpad(' ',80,' '),1,80) || " &
                    " substr(' ' || rpad(' ',80,' '),1,80) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',45,' '),1,45) || " &
                    " substr(' ' || rpad(' ',6,' '),1,6) || " &
                    " substr(' ' || rpad(' ',30,' '),1,30) || " &
                    " substr(' ' || rpad(' ',30,' '),1,30) || " &
                    " substr(' ' || rpad(' ',50,' '),1,50) || " &
                    " 'N' || " &
                    " 'N' || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " 'P' || " &
                    " '1' ||  " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) || " &
                    " substr(' ' || rpad(' ',10,' '),1,10) || " &
                    " substr(' ' || rpad(' ',8,' '),1,8) as Col1 " &
            " from BankParameters B,BankMaster Bm "
            Else
                ' Doubling each apostrophe lets the bank name sit inside a quoted SQL literal. A
                ' name with one apostrophe is written with two, and the database reads them back
                ' as one.
                Dim strBankName As String = Replace(objHeader.ClientName1, "'", "''")
                ' On SQL Server, address fields come from the branchmaster row with brtype 1, and
                ' the first 45-character field joins Name and Address1 with a space. A null
                ' RBICode becomes 'XXXXXXX'. The eight-character count fields hold, left-aligned,
                ' the number of brtype 6 branches and the row counts of CBSBRC, CBSACC, CBSTRN,
                ' CBSINP and CBSLPE. Each of those tables must already exist when this runs.
                strSQL = "  select IDENTITY(int, 1,1) AS Auto, left(isnull('CBA','') + space(3),3) +  " &
                  " left(isnull(STR('00000001', 8),'') + space(8),8) +    " &
                  " left(isnull('CTL','') + space(3),3) +  " &
                  " left(isnull(STR('" & ctlMonth & "', 2),'') + space(2),2) +  " &
                  " left(isnull(STR('" & ctlYear & "', 4),'') + space(4),4) + " &
                  " left(isnull('" & strBankName & "','') + space(80),80) +   " &
                  " left(isnull('D','') + space(1),1) +   " &
                  " left(isnull(convert(char(7), b.RBICode),'XXXXXXX') +  space(7),(7)) +     " &
                   " left(isnull('XXXXXXXXXX','') + space(10),10) +   " &
                  " left(isnull('','') + space(80),80) +   " &
                  " left(isnull('','') + space(80),80) +  " &
           " left(isnull(BM.Name,'') + ' ' + isnull(BM.Address1,'') + space(45),45) + " &
           " left(isnull(bm.Address2,'') + space(45),45) +   " &
             " left(isnull(bm.address3,'') + space(45),45) +  " &
             " left(isnull(bm.city,'') + space(45),45) +   " &
             " left(isnull(bm.state,'') + space(45),45) +   " &
             " left(isnull(convert (char(6),isnull(bm.pin,'')),'') + space(6),6) +   " &
             " left(isnull(bm.phone1,'') + space(30),30) +  " &
            " left(isnull(bm.fax,'') + space(30),30) +   " &
           " left(isnull(bm.email,'') + space(50),50) +  " &
          " left(isnull('N','') + space(1),1) + " &
            " left(isnull('N','') + space(1),1) +  " &
            " left(isnull('0','') + space(8),8) +   " &
            " left(isnull('P','') + space(1),1) +  " &
            " left(isnull('1','') + space(1),1) +  " &
           " left(isnull((select convert(char(8),count(*)) from branchmaster where brtype = 6),'') + space(8),8) +   " &
           " left(isnull('0','') + space(8),8) + " &
           " left(isnull((select convert(char(8),count(*)) from CBSBRC),'') + space(8),8) +   " &
            " left(isnull((select convert(char(8),count(*)) from CBSACC ),'') + space(8),8) + " &
           " left(isnull((select convert(char(8),count(*)) from cbstrn ),'') + space(8),8) +   " &
            " left(isnull((select convert(char(8),count(*)) from cbsINP ),'') + space(8),8) +  " &
           " left(isnull((select convert(char(8),count(*)) from cbsLPE ),'') + space(8),8) +   " &
            " left(isnull('0000000000','') + space(10),10) +   " &
           " left(isnull('XXXXXXXX','') + space(8),8) as Col1 " &
    " Into " & TempTable &
            "  from BankParameters B,branchmaster bm where bm.brtype = 1 "


            End If
            ' Runs the statement that creates and fills CBSCBA. The splice query below reads it.
            ExecuteQuery(strSQL, True, 180)
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Replaces positions 4–11 with Auto zero-padded to eight digits, so Auto 1 gives
                ' '00000001'. Positions 1–3 and position 12 onward are kept, so each line stays
                ' 705 characters long.
                strSQL = "select substr(col1,1,3) || substr(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))), length(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))))-7 )    || substr(col1,12,704) from " & TempTable & " "
            Else
                ' Performs the same splice on SQL Server. STR right-aligns Auto within eight
                ' characters, padding with spaces on the left rather than zeros.
                strSQL = "select substring(col1,1,3) + left(isnull(STR(cast(auto as varchar), 8),0) + space(8),8)   + substring(col1,12,704) from " & TempTable & " "
            End If
            ' The result table is read before the Finally block runs, so dropping CBSCBA there
            ' does not affect what is returned.
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSCBA", gModuleName, True)
        Finally
            ' Drops the working table whether the build succeeded or threw. Unlike GetCBSLPE, this
            ' method leaves no CBSCBA table behind after a call.
            If TempTable <> "" Then DropTableExist(TempTable, True)
        End Try
    End Function
#End Region
End Class
