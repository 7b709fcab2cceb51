' Builds two kinds of fixed-width text records, one line per qualifying account (tagged LPE) and
' control lines (tagged CBA), with SQL for either Oracle or SQL Server chosen by DBType. Each
' method stages its rows in a scratch table named through the shared TempTable field. It drops any
' old copy, fills the table with one CREATE TABLE AS or SELECT INTO whose Col1 is the whole record
' built from padded columns, then reads Col1 back with the row number spliced in. GetCBSLPENEW
' leaves ARFLPE in place. On SQL Server the CBA record counts the rows of ARFLPE, ARFBRC, ARFACC,
' ARFTRN and ARFINP, so those tables must already exist and be filled before GetCBSCBANEW runs.
Imports System.Data.OracleClient
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.BaseClasses
Imports Solroza.Banking.CBS.Enums
Imports System.Configuration
Imports System.Transactions
Imports Solroza.Banking.CBS

Partial Public Class dSTRCashTransfer
    Inherits clsCommon
#Region " Declarations & Constructors "

#End Region


#Region "Proc for FIU"

    ''' <summary>
    ''' Returns one fixed-width line per qualifying account, numbered by the staging table's Auto
    ''' column, and through dtCSV returns the same rows split into named fields. pDate supplies the
    ''' month and year for each line. On SQL Server it also starts the freeze-date window, which
    ''' pEndDate ends. pFAcno and pTAcno bound account numbers inclusively, and mReportSrNo is
    ''' copied as a text literal into every dtCSV row.
    ''' </summary>
    Public Function GetCBSLPENEW(ByVal pDate As Object, _
                         ByVal pFAcno As Double, _
                         ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Int16 = 0, Optional ByVal pEndDate As Object = Nothing) As DataTable
        Try
            ' GetMonYearForDate returns one string split on '|'; the first part is used below as
            ' the four-character year and the second as the two-character month.
            Dim mStrMonYr As String = GetMonYearForDate(pDate)
            Dim strSplit() As String = Split(mStrMonYr, "|")
            Dim mStrYY As String = strSplit(0)
            Dim mStrmm As String = strSplit(1)
            Dim mStrSql As String
            ' TempTable is a field shared with the rest of the class, but the dtCSV queries below
            ' name ARFLPE literally, so this value and those queries must stay in step.
            TempTable = "ARFLPE"

            ' Clears any ARFLPE left by an earlier run, because both CREATE TABLE AS and SELECT
            ' INTO fail when the target table already exists.
            DeleteDummyTable(TempTable)

            ' On Oracle each text field is forced to width n with substr(value || rpad(' ',n,'
            ' '),1,n), so a null or short value becomes spaces and a long one is cut. Numbers are
            ' right-aligned by prefixing rpad(' ',n,'0'), which is a space then n-1 zeros, and
            ' keeping the last n characters. For example, acno 12345 becomes fifteen zeros then
            ' 12345.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Positions run: 1-3 'LPE', 4-5 month, 6-9 year, 10-15 the placeholder '000001',
                ' 16-22 BSR code, 23-42 account, 43 'A', and so on, matching the offsets read into
                ' dtCSV below. Constitution is matched in CASE order, so the first pattern wins: a
                ' description holding both 'Firm' and 'Trust' gives 'B', and no match gives 'Z'.
                ' Rownum is taken outside the DISTINCT subquery, so numbering runs 1, 2, 3 with no
                ' gaps over the deduplicated lines. Only accounts present in ARFTRN appear.
                mStrSql = " Create Table " & TempTable & " as" _
                        & " select cast(Rownum as Number(10)) AS Auto, Col1 from (select distinct 'LPE' ||  '" _
                        & Right("00" & mStrmm, 2) & "' ||  " & Right("0000" & mStrYY, 4) _
                        & " ||  '000001' ||  " _
                        & "substr(b.BSRCode || rpad(' ',7,' '),1,7) ||  " _
                        & "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) ||  'A' ||  " _
                        & "substr(c.Name || rpad(' ',80,' '),1,80) ||  " _
                        & "substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))))-9 ) ||  " _
                        & "substr(' ' || rpad(' ',50,' '),1,50) ||  " _
                        & "NVL(to_char(c.RegistrationDate,'DD'),'00') ||  " _
                        & "   NVL(to_char(c.RegistrationDate,'MM'),'00') ||  " _
                        & "   NVL(to_char(c.RegistrationDate,'YYYY'),'0000') ||  " _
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
                        & "substr(c.OffFax || rpad(' ',30,' '),1,30) as Col1 " _
                        & " from ARFTRN t, Accounts a,Branchmaster B,Customer c" _
                        & " Left Outer Join Constitution co on co.code = c.Constitution " _
                        & " where t.acno = a.acno and " _
                        & " c.code = a.customerNumber " _
                        & "And a.acno between " & pFAcno & " and " & pTAcno & _
                        " and NVL(a.status,0) <> 9 and NVL(a.Authorised,0) = 0  " _
                        & " and a.branchcode = b.code ) "

            Else
                ' With no end date the freeze-date window collapses to the single day pDate.
                If pEndDate Is Nothing Then pEndDate = pDate
                ' The SQL Server layout differs from Oracle. BSR code takes 20 characters (16-35),
                ' and the account number is right-aligned in spaces (36-55). Addresses are merged
                ' into 225-character blocks, and the state codes and 'IN' follow them. The
                ' registration date is written as YYYY-MM-DD (1900-01-01 when missing), and the
                ' record ends with occupation at 958-1007. An empty residence shortname yields
                ' 'ZZ' because 'ZZ' is appended before cutting to two characters, and the
                ' correspondence state falls back to the residence state. An account qualifies if
                ' it has ARFTRN rows, or if it has status 10 and an active AccountFreez row dated
                ' inside the window.
                mStrSql = "select distinct IDENTITY(int, 1,1) AS Auto, " _
                        & "left(isnull('LPE','') + space(3),3) " _
                        & "   +  Right('00' + rtrim(ltrim(convert(char(2),'" & mStrmm & "'))),2) " _
                        & "+  Right('0000' + rtrim(ltrim(convert(char(4),'" & mStrYY & "'))),4) " _
                        & "+  left(isnull('000001','') + space(6),6)  " _
                        & "+     left (isnull(b.BsrCode,'') + space(20),20) " _
                        & "+    Right(space(20) + rtrim(ltrim(convert(char(20),a.acno))),20) " _
                        & "+  left(isnull(c.Name,'') + space(80),80) " _
                        & "+     Right('0000000000' + rtrim(ltrim(convert(char(10),C.code))),10) " _
                        & "+  left(isnull('A','') + space(1),1) " _
                        & "+      left (isnull(C.ResAddress1, 'ZZ') + ' ' + isnull(C.ResAddress2,'') " _
                        & " +  ' ' + isnull(C.ResAddress3,'') + space(225),225) " _
                        & "+     left (isnull(C.ResCity,'') + space(50),50) " _
                        & "+      LEFT (isnull(S1.ResShortname,'') + 'ZZ' + space(2),2) " _
                        & "+   left (isnull(C.ResPin,'') + space(10),10) " _
                        & "+   left (isnull('IN','') + space(2),2) " _
                        & "+   left (isnull(C.OfficeAddress1, '') + ' ' " _
                        & " + isnull(C.OfficeAddress2,'') + ' ' +  isnull(C.OfficeAddress3, '')" _
                        & " + space(225),225) " _
                        & "+      left (isnull(c.OffCity, '') + space(50),50) " _
                        & "+      LEFT (isnull(S2.CorShortname,isnull(S1.ResShortname,'ZZ')) + space(2),2) " _
                        & "+   left (isnull(C.Offpin,'') + space(10),10) " _
                        & "+    left (isnull('IN','') + space(2),2) " _
                        & "+   left (isnull(C.ResPhone1,'') + space(30),30) " _
                        & "+     left (isnull(c.CellPhone, '') + space(30),30) " _
                        & "+      left (isnull(c.ResFax,'') + space(30),30) " _
                        & "+     left (isnull(C.EmailId, '') + space(50),50) " _
                        & "+     left (isnull(C.PAN, '') + space(10),10) " _
                        & "+     left (isnull('', '') + space(30),30) " _
                        & "+   isnull(case when  co.descr Like '%Sole Proprietorship%' then 'A' " _
                        & " when  co.descr like '%Firm%' then 'B' " _
                        & " when  co.descr like '%HUF%' then 'C' " _
                        & " when  co.descr like '%Private Ltd Company%' then 'D'  " _
                        & " when  co.descr like '%Public ltd Company%' then 'E' " _
                        & " when  co.descr like '%Society%' then 'F' " _
                        & " when  co.descr like '%Association%' then 'G' " _
                        & " when  co.descr like '%Trust%' then 'H' " _
                        & " when  co.descr like '%Liquidator%' then 'I' " _
                        & " end ,'Z') " _
                        & "+  left(isnull(c.RegistrationNo,'') + space(20),20) " _
                        & "+    Right('0000' + rtrim(ltrim(isnull(convert(char(4),year(c.RegistrationDate)),'1900') " _
                        & " )),4) + '-' " _
                        & "+  Right('00' + rtrim(ltrim( " _
                        & " isnull(convert(char(2),month(c.RegistrationDate)),'01') " _
                        & " )),2) " _
                        & "+  '-' + Right('00' + rtrim(ltrim( " _
                        & " isnull(convert(char(2),day(c.RegistrationDate)),'01'))),2) " _
                        & "+  left(isnull(c.PlaceRegistration,'') + space(20),20) " _
                        & "+    left(isnull('IN','') + space(2),2) " _
                        & "+    left(isnull(o.Descr,'') + space(50),50) as Col1 " _
                        & " Into " & TempTable _
                        & "  from " _
                        & " Accounts a left outer join " _
                        & "(select acno from " _
                        & " ARFTRN Group by acno ) t on t.acno=a.acno" _
                        & " ,Branchmaster B,Customer c" _
                        & " Left Outer Join Constitution co on co.code = c.Constitution " _
                        & " left outer join Occupation O on c.Occupation =o.code and o.langid = 'EN-Us' " _
                        & " left outer join (select isnull(shortname,'') Resshortname,ci.code from states s,cities ci where s.code = ci.state) s1 on c.Rescitycode = s1.code " _
                        & " left outer join (select isnull(shortname,'') Corshortname,ci.code from states s,cities ci where s.code = ci.state) s2 on c.corrcitycode = s2.code" _
                        & " where " _
                        & "(t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(pDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "'  and isnull(b.status,0) = 0 ) ) " _
                        & " and " _
                        & " c.code = a.customerNumber " _
                        & "And a.acno between " & pFAcno & " and " & pTAcno & " and IsNull(a.status,0) <> 9 and IsNull(a.Authorised,0) = 0  " _
                        & " and a.branchcode = b.code "
                ' For bank natures 11 and 20, only accounts with at least one signatories row
                ' whose status is not 9 are kept. The clause is appended as a trailing AND, so it
                ' must remain the last condition added.
                If getBankNature() = 11 OrElse getBankNature() = 20 Then
                    mStrSql += "  and a.acno in(select acno from signatories where isnull(status,0) <> 9 ) "
                End If
            End If
            ' Only creates and fills ARFLPE; the rows are read back by the queries that follow.
            ExecuteQuery(mStrSql, True, 180)

            ' The Oracle output keeps characters 1-9 (type, month, year) and replaces the '000001'
            ' placeholder with Auto zero-padded to six digits, then appends everything from
            ' position 16; Auto 42 gives '000042'.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                mStrSql = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )  " _
                          & " || substr(col1,16,893) from " & TempTable & " "
            Else
                ' The SQL Server output drops the first 15 characters. It starts with Auto
                ' right-aligned in six spaces, then the constant 1 right-aligned in eight, then
                ' the record from position 16. Auto 42 gives '    42' followed by seven spaces and
                ' '1', then the BSR code.
                mStrSql = "select Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) " _
                          & "+Right(space(8) + rtrim(ltrim(convert(char(8),1))),8) " _
                          & "  + substring(col1,16,1187) from " & TempTable
            End If

            ' dtCSV is read straight from the staging table, not from the numbered output, so
            ' csvFileCode still holds '000001' while LineNumber carries Auto. Every offset here
            ' must match the Oracle layout built above.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " _
                                       & " subStr(col1,4,2) as cstMonth, " _
                                       & " subStr(col1,6,4) as csvYear, " _
                                       & " Auto as LineNumber, " _
                                       & "'" & mReportSrNo & "' as csvRepSrNo, " _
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
            Else
                ' AppSettings gives Nothing for a missing key, and appending "" turns that into an
                ' empty string, so only the value "2" selects the layout without csvFileCode.
                If (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                    dtCSV = OpenDataTable(" select " _
                                     & " Auto as LineNumber, " _
                                     & " '" & mReportSrNo & "' as csvRepSrNo, " _
                                     & " substring(col1,16,20) as csvBSRCode, " _
                                     & "  substring(col1,36,20) as csvAcNo, " _
                                     & "  substring(col1,56,80) as csvAcName, " _
                                     & "  substring(col1,136,10) as csvCustNo, " _
                                     & "  substring(col1,146,1) as csvRelation, " _
                                     & "  substring(col1,147,225) as csvResAdd, " _
                                     & "  substring(col1,372,50) as csvResCity, " _
                                     & " substring(col1,422,2) as csvResState, " _
                                     & " substring(col1,424,10) as csvResPin , " _
                                     & " substring(col1,434,2) as csvResCountry, " _
                                     & "  substring(col1,436,225) as csvCorrAdd, " _
                                     & " substring(col1,661,50) as csvCorrCity, " _
                                     & " substring(col1,711,2) as csvCorrState, " _
                                     & " substring(col1,713,10) as csvCorrPin , " _
                                     & " substring(col1,723,2) as csvcorrCountry, " _
                                     & "  substring(col1,725,30) as csvPhone , " _
                                     & "  substring(col1,755,30) as csvCell , " _
                                     & "  substring(col1,785,30) as csvFax , " _
                                     & "  substring(col1,815,50) as csvEmail , " _
                                     & "  substring(col1,865,10) as csvPan , " _
                                     & "  substring(col1,875,30) as csvUIN , " _
                                     & "  substring(col1,905,1) as csvTypeOfConst, " _
                                     & "  substring(col1,906,20) as csvRegNo, " _
                                     & "  substring(col1,926,10) as csvRegdate, " _
                                     & "  substring(col1,936,20) as csvRegPlace, " _
                                     & "  substring(col1,956,2) as csvRegCountry, " _
                                     & "  substring(col1,958,50) as csvOccupation " _
                                     & " from ARFLPE ", "", True)
                Else
                    ' The default SQL Server layout uses the same offsets as the "2" variant and
                    ' adds csvFileCode from positions 10-15.
                    dtCSV = OpenDataTable(" select " _
                                       & " Auto as LineNumber, " _
                                       & " '" & mReportSrNo & "' as csvRepSrNo, " _
                                       & " substring(col1,10,6) as csvFileCode, " _
                                       & " substring(col1,16,20) as csvBSRCode, " _
                                       & "  substring(col1,36,20) as csvAcNo, " _
                                       & "  substring(col1,56,80) as csvAcName, " _
                                       & "  substring(col1,136,10) as csvCustNo, " _
                                       & "  substring(col1,146,1) as csvRelation, " _
                                       & "  substring(col1,147,225) as csvResAdd, " _
                                       & "  substring(col1,372,50) as csvResCity, " _
                                       & " substring(col1,422,2) as csvResState, " _
                                       & " substring(col1,424,10) as csvResPin , " _
                                       & " substring(col1,434,2) as csvResCountry, " _
                                       & "  substring(col1,436,225) as csvCorrAdd, " _
                                       & " substring(col1,661,50) as csvCorrCity, " _
                                       & " substring(col1,711,2) as csvCorrState, " _
                                       & " substring(col1,713,10) as csvCorrPin , " _
                                       & " substring(col1,723,2) as csvcorrCountry, " _
                                       & "  substring(col1,725,30) as csvPhone , " _
                                       & "  substring(col1,755,30) as csvCell , " _
                                       & "  substring(col1,785,30) as csvFax , " _
                                       & "  substring(col1,815,50) as csvEmail , " _
                                       & "  substring(col1,865,10) as csvPan , " _
                                       & "  substring(col1,875,30) as csvUIN , " _
                                       & "  substring(col1,905,1) as csvTypeOfConst, " _
                                       & "  substring(col1,906,20) as csvRegNo, " _
                                       & "  substring(col1,926,10) as csvRegdate, " _
                                       & "  substring(col1,936,20) as csvRegPlace, " _
                                       & "  substring(col1,956,2) as csvRegCountry, " _
                                       & "  substring(col1,958,50) as csvOccupation " _
                                       & " from ARFLPE ", "", True)
                End If

            End If

            ' This runs after dtCSV is filled. ARFLPE is not dropped afterwards, which keeps it
            ' available for the row count taken in GetCBSCBANEW.
            GetCBSLPENEW = OpenDataTable(mStrSql, "", True)
        Catch ex As Exception
            ' Any failure, including one from the staging-table steps, is rethrown wrapped with
            ' this method's name and gModuleName.
            Throw LANVOVEXError(ex, "GetCBSLPENEW", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds the CBA control lines and returns them with Auto spliced into positions 4-11. On
    ''' Oracle there is one line per BankParameters row paired with each BankMaster row. On SQL
    ''' Server there is one per BankParameters row paired with each branchmaster row of brtype 1.
    ''' </summary>
    Public Function GetCBSCBANEW(ByVal pDate As Object, _
                         ByVal pRepTyp As String, _
                         ByVal pRep As String, _
                         ByVal pOpr As String, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Dim mstrmonyr As String
        ' Filled only on the SQL Server path; the Oracle record takes the bank name from
        ' BankMaster instead.
        Dim mClientName As String
        ' This object is created outside the Try, so an error here is not wrapped by
        ' LANVOVEXError. Its client name is used only on SQL Server.
        Dim obj As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.Banking, System.AppDomain.CurrentDomain.BaseDirectory)

        Try
            ' Same '|' split as in GetCBSLPENEW: the first part is the year and the second the
            ' month.
            mstrmonyr = GetMonYearForDate(pDate)
            Dim strSplit() As String = Split(mstrmonyr, "|")
            Dim mStrYY As String = strSplit(0)
            Dim mStrmm As String = strSplit(1)
            Dim mStrSql As String
            TempTable = "ARFCBA"

            ' Drops any ARFCBA left over from a previous run, since the create step below fails if
            ' it exists.
            DeleteDummyTable(TempTable)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The Oracle record holds: 1-3 'CBA', 4-11 the placeholder '00000001', 12-14
                ' 'CTL', 15-16 month, 17-20 year, 21-100 bank name, 101 'A', 102-108 RBI code,
                ' then fixed literals and blank-filled fields. With no join condition, every
                ' BankParameters row pairs with every BankMaster row.
                mStrSql = "  Create Table " & TempTable _
                            & " as" _
                            & " select cast(Rownum as Number(10)) AS Auto, " _
                            & "'CBA' ||  " _
                            & "'00000001' ||  " _
                            & "'CTL' ||  " _
                            & "'" & Right("00" & mStrmm, 2) & "' ||  " & Right("0000" & mStrYY, 4) _
                            & " ||  substr(Bm.BankName || rpad(' ',80,' '),1,80) ||  " _
                            & "'A' ||   " _
                            & " substr(b.RBICode || rpad(' ',7,' '),1,7) ||  " _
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
                            & "substr(' ' || rpad(' ',8,' '),1,8) as Col1 " _
                            & " from BankParameters B,BankMaster Bm "
            Else
                ' Single quotes in the client name are doubled so the value embedded below stays
                ' one SQL string literal; A'B becomes A''B.
                mClientName = obj.ClientName1
                ' STR converts its argument to a number and right-aligns it, so STR('00000001',8)
                ' gives seven spaces then '1', and a month of '3' becomes ' 3'. A null RBICode
                ' becomes 'XXXXXXX'. The count fields are taken from branchmaster rows of brtype 6
                ' and from the five staging tables as they stand when this statement runs.
                mStrSql = "  select IDENTITY(int, 1,1) AS Auto, " _
                            & "left(isnull('CBA','') + space(3),3) + " _
                            & "  left(isnull(STR('00000001', 8),'') + space(8),8) + " _
                            & "    left(isnull('CTL','') + space(3),3) + " _
                            & "  left(isnull(STR('" & mStrmm & "', 2),'') + space(2),2) + " _
                            & "  left(isnull(STR('" & mStrYY & "', 4),'') + space(4),4) " _
                            & "+  left(isnull('" & Replace(mClientName, "'", "''") & "','') + space(80),80) " _
                            & "+    left(isnull('D','') + space(1),1) +  " _
                            & "  left(isnull(convert(char(7), b.RBICode),'XXXXXXX') +  space(7),(7)) +  " _
                            & "    left(isnull('XXXXXXXXXX','') + space(10),10) +  " _
                            & "  left(isnull('','') + space(80),80) +  " _
                            & "  left(isnull('','') + space(80),80) +  " _
                            & " left(isnull(BM.Name,'') + ' ' + isnull(BM.Address1,'') + space(45),45) " _
                            & "+  left(isnull(bm.Address2,'') + space(45),45) " _
                            & "+    left(isnull(bm.address3,'') + space(45),45) " _
                            & "+   left(isnull(bm.city,'') + space(45),45) " _
                            & "+    left(isnull(bm.state,'') + space(45),45) " _
                            & "+    left(isnull(convert (char(6),isnull(bm.pin,'')),'') + space(6),6) " _
                            & "+    left(isnull(bm.phone1,'') + space(30),30) " _
                            & "+   left(isnull(bm.fax,'') + space(30),30) " _
                            & "+    left(isnull(bm.email,'') + space(50),50) " _
                            & "+   left(isnull('N','') + space(1),1) " _
                            & "+  left(isnull('N','') + space(1),1) " _
                            & "+   left(isnull('0','') + space(8),8) " _
                            & "+    left(isnull('P','') + space(1),1) " _
                            & "+   left(isnull('1','') + space(1),1) " _
                            & "+   left(isnull((select convert(char(8),count(*)) from branchmaster where brtype = 6),'') + space(8),8) " _
                            & "+    left(isnull('0','') + space(8),8) " _
                            & "+  left(isnull((select convert(char(8),count(*)) from ARFBRC),'') + space(8),8) " _
                            & "+    left(isnull((select convert(char(8),count(*)) from ARFACC ),'') + space(8),8) " _
                            & "+  left(isnull((select convert(char(8),count(*)) from ARFTRN ),'') + space(8),8) " _
                            & "+    left(isnull((select convert(char(8),count(*)) from ARFINP ),'') + space(8),8) " _
                            & "+   left(isnull((select convert(char(8),count(*)) from ARFLPE ),'') + space(8),8) " _
                            & "+    left(isnull('0000000000','') + space(10),10) " _
                            & "+    left(isnull('XXXXXXXX','') + space(8),8) as Col1 " _
                            & " Into " & TempTable _
                            & "  from BankParameters B,branchmaster bm where bm.brtype = 1 "
            End If

            ' Creates and fills ARFCBA in one step; its rows are read back just below.
            ExecuteQuery(mStrSql, True, 180)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' On Oracle, positions 4-11 are replaced with Auto zero-padded to eight digits,
                ' and the rest is kept from position 12 ('CTL' onward); Auto 1 gives '00000001'.
                mStrSql = "select substr(col1,1,3) || substr(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))), length(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))))-7 )  " _
                          & "  || substr(col1,12,704) from " & TempTable & " "

            Else
                ' On SQL Server, Auto goes through STR and is right-aligned in eight spaces, so
                ' Auto 1 gives seven spaces then '1' rather than Oracle's zero-filled number.
                mStrSql = "select substring(col1,1,3) + left(isnull(STR(cast(auto as varchar), 8),0) + space(8),8)   + substring(col1,12,704) from " & TempTable & " "
            End If

            GetCBSCBANEW = OpenDataTable(mStrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSCBANEW", gModuleName, True)
        Finally
            ' Runs on success and failure alike and drops whatever table TempTable names at that
            ' moment. That is ARFCBA once the assignment near the top has run, so unlike ARFLPE
            ' this table does not outlive the call.
            If TempTable <> "" Then DropTableExist(TempTable, True)
        End Try
    End Function

#End Region

End Class
