' Builds fixed-width lines for two report files on Oracle or SQL Server. Each record is assembled
' as one padded string column in a scratch table. GetCBSLPENEW writes one line per distinct
' customer-account combination that has rows in ARFTRN and falls in an account range. It stores
' the lines in ARFLPE, returns them with a line number spliced in, and through dtCSV also returns
' the stored lines cut into named fields. GetCBSCBANEW builds its record in ARFCBA. On SQL Server
' that record counts the rows of ARFBRC, ARFACC, ARFTRN, ARFINP and ARFLPE, so those tables must
' already exist; GetCBSLPENEW leaves ARFLPE in place for this. Both methods share the inherited
' TempTable field and DBType, and only GetCBSCBANEW drops its table at the end.
Imports System.Data
Imports System.Configuration

Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class dCashTransfer
    Inherits clsCommon

#Region "CTR STN Changes in CBS"

    ''' <summary>
    ''' pDate supplies the month and year written into every line. pFAcno and pTAcno are pasted into
    ''' the SQL as numbers and bound an inclusive BETWEEN on account number. dtCSV is an output
    ''' table of the same lines split into fields. mReportSrNo appears only in the Oracle dtCSV
    ''' query, as a constant column.
    ''' </summary>
    Public Function GetCBSLPENEW(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Int16 = 0) As DataTable
        Try
            Dim pFile As String
            Dim ArrMonYear As Object
            Dim Month As String
            Dim Year As String
            ' GetMonYearForDate returns year and month joined by "|", so index 0 is the year and
            ' index 1 the month. The month is later padded, so a month of "3" is written as "03".
            pFile = GetMonYearForDate(pDate)
            ArrMonYear = Split(pFile, "|")
            Year = ArrMonYear(0)
            Month = ArrMonYear(1)
            Dim sSql As String
            ' TempTable is a field shared with the rest of the class. It is set here so the drop,
            ' the create and the final read all name the same table.
            TempTable = "ARFLPE"
            ' CREATE TABLE ... AS SELECT and SELECT ... INTO both fail if the target already
            ' exists, so any copy from an earlier run is removed first.
            DeleteDummyTable(TempTable)
            ' The Oracle line is 894 characters. Positions 16-22 hold the BSR code, 23-42 the
            ' account, 43 'A', 44-123 the name and 124-133 the customer code. Then come 50 blanks,
            ' the registration date as DDMMYYYY ('00000000' when null), the constitution letter at
            ' 192, and the registration and address fields. The Oracle dtCSV query below cuts the
            ' line at exactly these offsets, so widths here and offsets there must change
            ' together.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle treats a null in || as an empty string, so a null text column still fills
                ' its full padded width. The account number is right-aligned in 20 zero-filled
                ' characters, so 12345 becomes 00000000000000012345, the customer code in 10. The '000001'
                ' at positions 10-15 is a placeholder overwritten by the row number when the lines
                ' are read back. The constitution CASE takes the first pattern that matches, and
                ' no match gives 'Z'.
                sSql = " Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, Col1 from (select distinct " _
                    & "'LPE' ||  '" & Right("00" & Month, 2) & "' ||  " & Right("0000" & Year, 4) & " ||  " _
                    & "'000001' ||  " _
                    & "substr(b.BSRCode || rpad(' ',7,' '),1,7) ||  " _
                    & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) ||  " _
                    & "'A' ||  " _
                    & "substr(c.Name || rpad(' ',80,' '),1,80) ||  " _
                    & "substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))))-9 ) ||  " _
                    & "substr(' ' || rpad(' ',50,' '),1,50) ||  " _
                    & "NVL(to_char(c.RegistrationDate,'DD'),'00') ||   " _
                    & "  NVL(to_char(c.RegistrationDate,'MM'),'00') ||   " _
                    & "  NVL(to_char(c.RegistrationDate,'YYYY'),'0000') ||  " _
                    & "  NVL(case when  co.descr Like '%Sole Proprietorship%' then 'A' " _
                    & " when  co.descr like '%Firm%' then 'B' " _
                    & " when  co.descr like '%HUF%' then 'C' " _
                    & " when  co.descr like '%Private Ltd Company%' then 'D'  " _
                    & " when  co.descr like '%Public ltd Company%' then 'E' " _
                    & " when  co.descr like '%Society%' then 'F' " _
                    & " when  co.descr like '%Association%' then 'G' " _
                    & " when  co.descr like '%Trust%' then 'H' " _
                    & " when  co.descr like '%Liquidator%' then 'I' " _
                    & " end ,'Z') ||  " _
                    & "substr(c.RegistrationNo || rpad(' ',20,' '),1,20) ||  " _
                    & "substr(' ' || rpad(' ',20,' '),1,20) ||  " _
                    & "substr(c.PlaceRegistration || rpad(' ',20,' '),1,20) ||  " _
                    & "substr(c.pan || rpad(' ',10,' '),1,10) ||  " _
                    & "substr(c.ResAddress1 || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(c.ResAddress2 || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(c.ResAddress3 || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(c.ResCity || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) ||  " _
                    & "substr(C.ResPhone1 || rpad(' ',30,' '),1,30) ||  " _
                    & "substr(C.ResFax || rpad(' ',30,' '),1,30) ||  " _
                    & "substr(C.EmailID || rpad(' ',50,' '),1,50) ||  " _
                    & "substr(c.OfficeAddress1 || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(c.OfficeAddress2 || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(c.OfficeAddress3 || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(c.OffCity || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.OffPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.OffPin as varchar2(6)))))-5 ) ||  " _
                    & "substr(c.offphone2 || rpad(' ',30,' '),1,30) ||  " _
                    & "substr(c.OffFax || rpad(' ',30,' '),1,30) as Col1  " _
                    & "from ARFTRN t, Accounts a,Branchmaster B,Customer c Left Outer Join Constitution co " _
                    & "on co.code = c.Constitution  where t.acno = a.acno and  " _
                    & "c.code = a.customerNumber And a.acno between " & pFAcno & " and " & pTAcno _
                    & " and NVL(a.status,0) <> 9 and NVL(a.Authorised,0) = 0  " _
                    & " and a.branchcode = b.code ) "

            Else

                ' The SQL Server line is 1007 characters and uses its own layout. The BSR code
                ' takes 20 characters at 16. The account is right-aligned in spaces at 36, so
                ' 12345 becomes 15 spaces then 12345. The customer code is zero-filled at 136.
                ' Each address is one 225-character block, and a null ResAddress1 shows as 'ZZ'. A
                ' state short name is suffixed with 'ZZ' and cut to 2, so a missing state gives
                ' 'ZZ'. The registration date is YYYY-MM-DD, with a null date giving 1900-01-01.
                sSql = "select distinct IDENTITY(int, 1,1) AS Auto, " _
                & "left(isnull('LPE','') + space(3),3)    + " _
                & " Right('00' + rtrim(ltrim(convert(char(2),'" & Month & "'))),2) + " _
                & " Right('0000' + rtrim(ltrim(convert(char(4),'" & Year & "'))),4) + " _
                & " left(isnull('000001','') + space(6),6)  +    " _
                & " left (isnull(b.BsrCode,'') + space(20),20) +    " _
                & "Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) + " _
                & " left(isnull(c.Name,'') + space(80),80) +     " _
                & "Right('0000000000' + rtrim(ltrim(convert(char(10),C.code))),10) + " _
                & " left(isnull('A','') + space(1),1) +     " _
                & " left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'')  + " _
                & " ' ' + isnull(C.ResAddress3,'') + space(225),225) +    " _
                & " left (isnull(C.ResCity,'') + space(50),50) +     " _
                & " LEFT (isnull(S1.ResShortname,'') + 'ZZ' + space(2),2) +  " _
                & " left (isnull(C.ResPin,'') + space(10),10) +  " _
                & " left (isnull('IN','') + space(2),2) +  " _
                & " left (isnull(C.OfficeAddress1, '') + ' '  + isnull(C.OfficeAddress2,'') + ' ' +  " _
                & "isnull(C.OfficeAddress3, '') + space(225),225) +     " _
                & " left (isnull(c.OffCity, '') + space(50),50) +     " _
                & " LEFT (isnull(S2.CorShortname,'') + 'ZZ' + space(2),2) +  " _
                & " left (isnull(C.Offpin,'') + space(10),10) +   " _
                & " left (isnull('IN','') + space(2),2) +  " _
                & " left (isnull(C.ResPhone1,'') + space(30),30) +    " _
                & " left (isnull(c.CellPhone, '') + space(30),30) +     " _
                & " left (isnull(c.ResFax,'') + space(30),30) +    " _
                & " left (isnull(C.EmailId, '') + space(50),50) +    " _
                & " left (isnull(C.PAN, '') + space(10),10) +    " _
                & " left (isnull('', '') + space(30),30) +  " _
                & " isnull(case when  co.descr Like '%Sole Proprietorship%' then 'A' " _
                & " when  co.descr like '%Firm%' then 'B' " _
                & " when  co.descr like '%HUF%' then 'C' " _
                & " when  co.descr like '%Private Ltd Company%' then 'D'  " _
                & " when  co.descr like '%Public ltd Company%' then 'E' " _
                & " when  co.descr like '%Society%' then 'F' " _
                & " when  co.descr like '%Association%' then 'G' " _
                & " when  co.descr like '%Trust%' then 'H' " _
                & " when  co.descr like '%Liquidator%' then 'I' " _
                & " end ,'Z') + " _
                & " left(isnull(c.RegistrationNo,'') + space(20),20) +   " _
                & " Right('0000' + rtrim(ltrim(isnull(convert(char(4),year(c.RegistrationDate)),'1900')  )),4) +" _
                & " '-' + " _
                & " Right('00' + rtrim(ltrim(  isnull(convert(char(2),month(c.RegistrationDate)),'01')  )),2) + " _
                & " '-' + Right('00' + rtrim(ltrim(  isnull(convert(char(2),day(c.RegistrationDate)),'01'))),2) + " _
                & " left(isnull(c.PlaceRegistration,'') + space(20),20) +   " _
                & " left(isnull('IN','') + space(2),2) +   " _
                & " left(isnull(o.Descr,'') + space(50),50) as Col1  " _
                & "Into " & TempTable & " " _
                & " from ARFTRN t, Accounts a,Branchmaster B,Customer c Left Outer Join Constitution co on co.code = c.Constitution " _
                & " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " _
                & " left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci" _
                & " where s.code = ci.state) s1 on c.Rescitycode = s1.code  left outer join" _
                & " (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci" _
                & " where s.code = ci.state) s2 on c.corrcitycode = s2.code" _
                & " where t.acno = a.acno and  " _
                & "c.code = a.customerNumber And a.acno between " & pFAcno & " and " & pTAcno _
                & " and IsNull(a.status,0) <> 9 and IsNull(a.Authorised,0) = 0   and a.branchcode = b.code "

                ' Only for getBankNature 11 or 20 are accounts limited to those with at least one
                ' signatories row whose status is not 9. The clause is appended inside the SQL
                ' Server branch, so Oracle never applies it.
                If getBankNature = 11 OrElse getBankNature = 20 Then
                    sSql = sSql & "  and a.acno in(select acno from signatories where isnull(status,0) <> 9 ) "
                End If

            End If


            ' This only fills the scratch table. The lines reach the caller through the two reads
            ' below.
            ExecuteQuery(sSql, True, 180)

            ' The scratch table keeps its placeholder text at positions 10-15. Renumbering happens
            ' only in the returned select, so the csvFileCode columns read from the table still
            ' show '000001'.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' This keeps positions 1-9, puts Auto zero-filled to 6 where positions 10-15 were,
                ' and appends position 16 onward, so row 7 gets '000007'. Rownum is assigned over
                ' the distinct subquery with no ORDER BY, so which line receives which number
                ' follows the order Oracle returns them.
                sSql = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 ) " _
                  & "  || substr(col1,16,893) from " & TempTable & " "
            Else
                ' On SQL Server positions 1-15 are dropped entirely. Each line instead starts with
                ' Auto right-aligned in 6 spaces and then '1' right-aligned in 8. Row 7 therefore
                ' begins '     7       1', followed by positions 16-1007, for 1006 characters in
                ' all.
                sSql = "select Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) +" _
                      & "Right(space(8) + rtrim(ltrim(convert(char(8),1))),8) " _
                      & "  + substring(col1,16,1187) from " & TempTable
            End If

            ' The Oracle test comes first, so the CTRCSVTYPE setting affects only SQL Server. Here
            ' csvOccupation is the 50 blank characters, csvRegdate is DDMMYYYY, and LineNumber is
            ' the same Auto that the returned lines carry.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " _
                        & " subStr(col1,4,2) as cstMonth, " _
                        & " subStr(col1,6,4) as csvYear, " _
                        & " Auto as LineNumber," _
                        & " '" & mReportSrNo & "' as csvRepSrNo, " _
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
                        & " from ARFLPE ", "", True)

            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper() = "2" Then

                ' This branch is taken only when CTRCSVTYPE is exactly "2". A missing setting
                ' becomes "" through the & "" and falls to the Else. The only difference from the
                ' Else is that csvFileCode is omitted.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType,  " _
                        & " substring(col1,4,2) as cstMonth,  " _
                        & " substring(col1,6,4) as csvYear,  " _
                        & " Auto as LineNumber,  " _
                        & " substring(col1,16,20) as csvBSRCode,  " _
                        & " substring(col1,36,20) as csvAcNo,  " _
                        & " substring(col1,56,80) as csvAcName,  " _
                        & " substring(col1,136,10) as csvCustNo,  " _
                        & " substring(col1,146,1) as csvRelation,  " _
                        & " substring(col1,147,225) as csvResAdd,  " _
                        & " substring(col1,372,50) as csvResCity, " _
                        & " substring(col1,422,2) as csvResState, " _
                        & " substring(col1,424,10) as csvResPin , " _
                        & " substring(col1,434,2) as csvResCountry,  " _
                        & " substring(col1,436,225) as csvCorrAdd, " _
                        & " substring(col1,661,50) as csvCorrCity, " _
                        & " substring(col1,711,2) as csvCorrState, " _
                        & " substring(col1,713,10) as csvCorrPin , " _
                        & " substring(col1,723,2) as csvcorrCountry,  " _
                        & " substring(col1,725,30) as csvPhone ,  " _
                        & " substring(col1,755,30) as csvCell ,  " _
                        & " substring(col1,785,30) as csvFax ,  " _
                        & " substring(col1,815,50) as csvEmail ,  " _
                        & " substring(col1,865,10) as csvPan ,  " _
                        & " substring(col1,875,30) as csvUIN ,  " _
                        & " substring(col1,905,1) as csvTypeOfConst,  " _
                        & " substring(col1,906,20) as csvRegNo,  " _
                        & " substring(col1,926,10) as csvRegdate,  " _
                        & " substring(col1,936,20) as csvRegPlace,  " _
                        & " substring(col1,956,2) as csvRegCountry,  " _
                        & " substring(col1,958,50) as csvOccupation " _
                        & " from ARFLPE ", "", True)
            Else
                ' Default SQL Server split. The offsets mirror the 1007-character layout built
                ' above, so csvRegdate is the 10-character YYYY-MM-DD text.
                dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType,  " _
                        & " substring(col1,4,2) as cstMonth,  " _
                        & " substring(col1,6,4) as csvYear,  " _
                        & " Auto as LineNumber,  " _
                        & " substring(col1,10,6) as csvFileCode, " _
                        & " substring(col1,16,20) as csvBSRCode,  " _
                        & " substring(col1,36,20) as csvAcNo,  " _
                        & " substring(col1,56,80) as csvAcName,  " _
                        & " substring(col1,136,10) as csvCustNo,  " _
                        & " substring(col1,146,1) as csvRelation,  " _
                        & " substring(col1,147,225) as csvResAdd,  " _
                        & " substring(col1,372,50) as csvResCity, " _
                        & " substring(col1,422,2) as csvResState, " _
                        & " substring(col1,424,10) as csvResPin , " _
                        & " substring(col1,434,2) as csvResCountry,  " _
                        & " substring(col1,436,225) as csvCorrAdd, " _
                        & " substring(col1,661,50) as csvCorrCity, " _
                        & " substring(col1,711,2) as csvCorrState, " _
                        & " substring(col1,713,10) as csvCorrPin , " _
                        & " substring(col1,723,2) as csvcorrCountry,  " _
                        & " substring(col1,725,30) as csvPhone ,  " _
                        & " substring(col1,755,30) as csvCell ,  " _
                        & " substring(col1,785,30) as csvFax ,  " _
                        & " substring(col1,815,50) as csvEmail ,  " _
                        & " substring(col1,865,10) as csvPan ,  " _
                        & " substring(col1,875,30) as csvUIN ,  " _
                        & " substring(col1,905,1) as csvTypeOfConst,  " _
                        & " substring(col1,906,20) as csvRegNo,  " _
                        & " substring(col1,926,10) as csvRegdate,  " _
                        & " substring(col1,936,20) as csvRegPlace,  " _
                        & " substring(col1,956,2) as csvRegCountry,  " _
                        & " substring(col1,958,50) as csvOccupation " _
                        & " from ARFLPE ", "", True)
            End If
            ' ARFLPE is left in place because the Finally is empty. That is what lets the dtCSV
            ' read above and the ARFLPE count in GetCBSCBANEW's SQL Server branch see these rows.
            Return OpenDataTable(sSql, "", True)

        Catch Err As Exception
            ' The failure is wrapped with this method's name and rethrown. If the error happens
            ' before dtCSV is assigned, the caller's table is left as it was passed in.
            Throw LANVOVEXError(Err, "GetCBSLPENEW", gModuleName, True)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Get CBS CBA File Data
    ''' </summary>
    ''' <param name="pDate"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetCBSCBANEW(ByVal pDate As Object, ByVal pRepTyp As String, ByVal pRep As String, ByVal pOpr As String, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        ' The record depends on pDate and the bank tables and, on SQL Server, also on the client
        ' name and the row counts of the ARF tables and of type-6 branches.
        Dim pFile As String
        ' ClientName is filled only on SQL Server, and its single quotes are doubled before it is
        ' pasted into the SQL literal.
        Dim ClientName As String
        ' This is created outside the Try, so a failure here is not wrapped by LANVOVEXError and the
        ' Finally drop does not run. It is created on Oracle too, though only the SQL Server
        ' branch reads ClientName.
        Dim newhdr As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.Banking, AppDomain.CurrentDomain.BaseDirectory)
        Try
            Dim ArrMonYear As Object
            Dim Month As String
            Dim Year As String
            ' This uses the same "year|month" split as GetCBSLPENEW: index 0 is the year and index
            ' 1 the month.
            pFile = GetMonYearForDate(pDate)
            ArrMonYear = Split(pFile, "|")
            Year = ArrMonYear(0)
            Month = ArrMonYear(1)
            Dim sSql As String
            ' Reassigning the shared field means that, after this call, TempTable no longer names
            ' ARFLPE.
            TempTable = "ARFCBA"

            DeleteDummyTable(TempTable)

            ' Both layouts come to 705 characters with the same field widths. The content differs,
            ' though: the name-flag is 'A' here and 'D' on SQL Server, and Oracle leaves the count
            ' fields blank.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Because BankParameters and BankMaster are joined with no condition, there is one
                ' row per pair. Positions 1-3 hold 'CBA' and 4-11 the '00000001' placeholder that
                ' the read-back replaces. Then come 'CTL', the month, the year, the 80-character
                ' bank name, 'A', the 7-character RBI code and ten x's. The rest is blank padding
                ' plus fixed 'N', 'N', 'P' and '1' flags.
                sSql = "  Create Table " & TempTable & " as select cast(Rownum as Number(10)) AS Auto, " _
                    & "'CBA' ||  " _
                    & "'00000001' ||  " _
                    & "'CTL' ||  " _
                     & "'" & Right("00" & Month, 2) & "' ||  " _
                    & "" & Right("0000" & Year, 4) & " ||  " _
                    & "substr(Bm.BankName || rpad(' ',80,' '),1,80) ||  " _
                    & "'A' ||    " _
                    & "substr(b.RBICode || rpad(' ',7,' '),1,7) ||  " _
                    & "'xxxxxxxxxx' ||  " _
                    & "substr(' ' || rpad(' ',80,' '),1,80) ||  " _
                    & "substr(' ' || rpad(' ',80,' '),1,80) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',45,' '),1,45) ||  " _
                    & "substr(' ' || rpad(' ',6,' '),1,6) ||  " _
                    & "substr(' ' || rpad(' ',30,' '),1,30) ||  " _
                    & "substr(' ' || rpad(' ',30,' '),1,30) ||  " _
                    & "substr(' ' || rpad(' ',50,' '),1,50) ||  " _
                    & "'N' ||  " _
                    & "'N' ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "'P' ||  " _
                    & "'1' ||   " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) ||  " _
                    & "substr(' ' || rpad(' ',10,' '),1,10) ||  " _
                    & "substr(' ' || rpad(' ',8,' '),1,8) as Col1  " _
                    & "from BankParameters B,BankMaster Bm "

            Else
                ' ClientName1 comes from the header object built before the Try.
                ClientName = newhdr.ClientName1
                ' This gives one row per BankParameters row for each branch with brtype 1. STR
                ' right-aligns in spaces, so a month of "3" or "03" becomes ' 3' rather than '03'.
                ' The 'D' flag and the branch address fill the block Oracle leaves blank. Each
                ' count is converted to char(8) and so is left-aligned, with 42 becoming '42' plus
                ' six spaces. The subqueries fail unless ARFBRC, ARFACC, ARFTRN, ARFINP and ARFLPE
                ' exist.
                sSql = "  select IDENTITY(int, 1,1) AS Auto, " _
                    & "left(isnull('CBA','') + space(3),3) +  " _
                    & " left(isnull(STR('00000001', 8),'') + space(8),8) +   " _
                    & "  left(isnull('CTL','') + space(3),3) +  " _
                    & " left(isnull(STR('" & Month & "', 2),'') + space(2),2) +  " _
                    & " left(isnull(STR('" & Year & "', 4),'') + space(4),4) +" _
                    & "  left(isnull('" & Replace(ClientName, "'", "''") & "','') + space(80),80) +   " _
                    & " left(isnull('D','') + space(1),1) +   " _
                    & " left(isnull(convert(char(7), b.RBICode),'XXXXXXX') + " _
                    & " space(7),(7)) +     " _
                    & " left(isnull('XXXXXXXXXX','') + space(10),10) +   " _
                    & " left(isnull('','') + space(80),80) +   " _
                    & " left(isnull('','') + space(80),80) +  " _
                    & " left(isnull(BM.Name,'') + ' ' + " _
                    & "isnull(BM.Address1,'') + space(45),45) + " _
                    & " left(isnull(bm.Address2,'') + space(45),45) +   " _
                    & " left(isnull(bm.address3,'') + space(45),45) +  " _
                    & " left(isnull(bm.city,'') + space(45),45) +   " _
                    & " left(isnull(bm.state,'') + space(45),45) +   " _
                    & " left(isnull(convert (char(6),isnull(bm.pin,'')),'') + space(6),6) +   " _
                    & " left(isnull(bm.phone1,'') + space(30),30) +  " _
                    & " left(isnull(bm.fax,'') + space(30),30) +   " _
                    & " left(isnull(bm.email,'') + space(50),50) +  " _
                    & " left(isnull('N','') + space(1),1) + " _
                    & " left(isnull('N','') + space(1),1) +  " _
                    & " left(isnull('0','') + space(8),8) +   " _
                    & " left(isnull('P','') + space(1),1) +  " _
                    & " left(isnull('1','') + space(1),1) +  " _
                    & " left(isnull((select convert(char(8),count(*)) from branchmaster where brtype = 6),'') + space(8),8) +   " _
                    & " left(isnull('0','') + space(8),8) + " _
                    & " left(isnull((select convert(char(8),count(*)) from ARFBRC),'') + space(8),8) +   " _
                    & " left(isnull((select convert(char(8),count(*)) from ARFACC ),'') + space(8),8) + " _
                    & " left(isnull((select convert(char(8),count(*)) from ARFTRN ),'') + space(8),8) +   " _
                    & " left(isnull((select convert(char(8),count(*)) from ARFINP ),'') + space(8),8) +  " _
                    & " left(isnull((select convert(char(8),count(*)) from ARFLPE ),'') + space(8),8) +   " _
                    & " left(isnull('0000000000','') + space(10),10) +   " _
                    & " left(isnull('XXXXXXXX','') + space(8),8) as Col1  " _
                    & "Into " & TempTable & "  " _
                    & "from BankParameters B,branchmaster bm where bm.brtype = 1 "

            End If

            ' This creates ARFCBA. The returned rows come from the renumbering select that
            ' follows.
            ExecuteQuery(sSql, True, 180)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Positions 4-11 are replaced by Auto zero-filled to 8, so row 1 becomes
                ' '00000001'. The 704 characters taken from position 12 cover the remaining 694,
                ' so each line stays 705 long.
                sSql = "select substr(col1,1,3) || substr(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))), length(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))))-7 ) " _
                       & "   || substr(col1,12,704) from " & TempTable & " "
            Else
                ' STR right-aligns Auto in 8 spaces, so row 1 becomes '       1', unlike Oracle's
                ' zero fill. The line length is again 705.
                sSql = "select substring(col1,1,3) + left(isnull(STR(cast(auto as varchar), 8),0) + space(8),8)  " _
                        & " + substring(col1,12,704) from " & TempTable & " "
            End If

            ' OpenDataTable runs before the Finally, so every row is read before ARFCBA is
            ' dropped.
            Return OpenDataTable(sSql, "", True)

        Catch Err As Exception
            ' The failure is wrapped with this method's name and rethrown. The Finally below still
            ' runs.
            Throw LANVOVEXError(Err, "GetCBSCBANEW", gModuleName, True)
        Finally
            ' The drop runs on success and on failure alike, so ARFCBA does not outlive the call,
            ' unlike ARFLPE.
            If TempTable <> "" Then DropTableExist(TempTable, True)

        End Try
    End Function

#End Region

End Class
