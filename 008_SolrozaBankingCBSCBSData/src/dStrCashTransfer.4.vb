' Builds fixed-width text records for an export file. GetCBSLPE writes one record per qualifying
' account and customer to table CBSLPE. GetCBSCBA writes a single control record to table CBSCBA.
' Each method chooses Oracle or other-dialect SQL by DBType, drops any leftover copy of its table,
' and materialises one string column Col1 with an Auto row number. It then reads Col1 back with
' Auto spliced into a fixed slot. Both methods set the shared class member TempTable. On the
' non-Oracle path the CBA record counts rows in CBSLPE, CBSBRC, CBSACC, CBSTRN and CBSINP, so
' those tables must exist first; GetCBSLPE leaves CBSLPE in place for this.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Partial Public Class dSTRCashTransfer
    Inherits clsCommon

#Region "PCTR"

    ''' <summary>
    ''' Returns one-column rows holding the full LPE record for each account numbered between pFAcno
    ''' and pTAcno, with the sequence number spliced in. dtCSV is filled with the same CBSLPE rows
    ''' cut into named fixed-width fields. pDate supplies the month and year. pEndDate supplies the
    ''' date column and, outside Oracle, the end of the freeze-date window.
    ''' </summary>
    Function GetCBSLPE(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal pEndDate As Object = Nothing) As DataTable
        Try
            Dim strSql As String
            Dim ary As Object
            Dim strCTRMon As String
            Dim strCTRYr As String
            Dim strFileCode As String
            Dim lineno As Integer
            Dim strMon As String
            Dim strCurDate As String
            Dim rsTrn As DataTable
            Dim ssimpleHdr As String
            Dim ssimpletrn As String

            Dim sComplexTrn01 As String
            Dim sComplexTempTrn01 As String

            Dim sComplexHdr As String
            Dim i1 As Integer
            Dim pYr As String
            Dim pMon As String
            Dim strFileCreditcode As String

            ' GetMonYearForDate returns year and month joined by "|", year first, so ary(0) is the
            ' year and ary(1) the month.
            strMon = GetMonYearForDate(pDate)
            ary = Split(strMon, "|")
            pYr = ary(0)
            pMon = ary(1)

            ' Formats pEndDate as ddMMyyyy. Only the non-Oracle dtCSV queries use this value, as
            ' the cstDate column.
            strCurDate = CDate(pEndDate).ToString("ddMMyyyy")

            ' Both CREATE TABLE ... AS and SELECT ... INTO fail when the target table exists, so
            ' any CBSLPE left by an earlier run is removed first. The table is not dropped at the
            ' end of this method, because GetCBSCBA counts its rows.
            TempTable = "CBSLPE"
            DeleteDummyTable(TempTable)
            '' Table Master 
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle path: the join to CBSTRN yields one row per transaction, and the inner
                ' DISTINCT collapses these to one record per account; Rownum then numbers the
                ' distinct rows. Only accounts with status other than 9 and Authorised 0 are kept.
                ' Numbers are zero-padded on the left by prefixing rpad(' ',n,'0') and keeping the
                ' last n characters, so account 12345 becomes 00000000000000012345. Text fields
                ' are space-padded and cut to width. Month is padded in VB, so "3" becomes "03".
                strSql = " Create Table " & TempTable & " as " & _
                    "select cast(Rownum as Number(10)) AS Auto, Col1 from (select distinct " & _
                    "'LPE' ||  " & _
                    "'" & Right("00" & pMon, 2) & "' ||  " & Right("0000" & pYr, 4) & " ||  " & _
                    "'000001' ||  " & _
                    "substr(b.BSRCode || rpad(' ',7,' '),1,7) ||  " & _
                    "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) ||  " & _
                    "'A' ||  " & _
                    "substr(c.Name || rpad(' ',80,' '),1,80) ||  " & _
                    "substr(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))), length(rpad(' ', 10, '0') || rtrim(ltrim(cast(C.code as varchar2(20)))))-9 ) ||  " & _
                    "substr(' ' || rpad(' ',50,' '),1,50) ||  " & _
                    "NVL(to_char(c.RegistrationDate,'DD'),'00') ||    " & _
                    " NVL(to_char(c.RegistrationDate,'MM'),'00') ||    " & _
                    " NVL(to_char(c.RegistrationDate,'YYYY'),'0000') ||   " & _
                    " NVL(case when  co.descr Like '%Sole Proprietorship%' then 'A' " & _
                    " when  co.descr like '%Firm%' then 'B' " & _
                    " when  co.descr like '%HUF%' then 'C' " & _
                    " when  co.descr like '%Private Ltd Company%' then 'D'  " & _
                    " when  co.descr like '%Public ltd Company%' then 'E' " & _
                    " when  co.descr like '%Society%' then 'F' " & _
                    " when  co.descr like '%Association%' then 'G' " & _
                    " when  co.descr like '%Trust%' then 'H' " & _
                    " when  co.descr like '%Liquidator%' then 'I' " & _
                    " end ,'Z') ||  " & _
                    "substr(c.RegistrationNo || rpad(' ',20,' '),1,20) ||  " & _
                    "substr(' ' || rpad(' ',20,' '),1,20) ||  " & _
                    "substr(c.PlaceRegistration || rpad(' ',20,' '),1,20) ||  " & _
                    "substr(c.pan || rpad(' ',10,' '),1,10) ||  " & _
                    "substr(c.ResAddress1 || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(c.ResAddress2 || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(c.ResAddress3 || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(c.ResCity || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.ResPin as varchar2(6)))))-5 ) ||  " & _
                    "substr(C.ResPhone1 || rpad(' ',30,' '),1,30) ||  " & _
                    "substr(C.ResFax || rpad(' ',30,' '),1,30) ||  " & _
                    "substr(C.EmailID || rpad(' ',50,' '),1,50) ||  " & _
                    "substr(c.OfficeAddress1 || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(c.OfficeAddress2 || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(c.OfficeAddress3 || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(c.OffCity || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.OffPin as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(C.OffPin as varchar2(6)))))-5 ) ||  " & _
                    "substr(c.offphone2 || rpad(' ',30,' '),1,30) ||  " & _
                    "substr(c.OffFax || rpad(' ',30,' '),1,30) as Col1 " & _
                    " from CBSTRN t, Accounts a,Branchmaster B,Customer c Left Outer Join Constitution co on co.code = c.Constitution " & _
                    " where t.acno = a.acno and  c.code = a.customerNumber And a.acno between " & pFAcno & " and " & pTAcno & _
                    " and NVL(a.status,0) <> 9 and NVL(a.Authorised,0) = 0  " & _
                    " and a.branchcode = b.code ) "
            Else
                ' Builds the same 894-character layout with SQL Server functions, written INTO
                ' CBSLPE. Positions: 1-3 LPE, 4-5 month, 6-9 year, 10-15 placeholder number, 16-22
                ' BSR code, 23-42 account, 43 relation A, 44-123 name, 124-133 customer code,
                ' 134-183 blank, 184-191 registration date, 192 constitution letter. Then
                ' registration number, place, PAN, residence block and office block follow. A
                ' missing registration date gives eight spaces here but 00000000 on Oracle. For
                ' the constitution letter, the first LIKE that matches wins and no match gives Z,
                ' so "Partnership Firm" yields B.
                strSql = "select distinct IDENTITY(int, 1,1) AS Auto, " & _
                    "left(isnull('LPE','') + space(3),3)    " & _
                    "+  Right('00' + rtrim(ltrim(convert(char(2),'" & pMon & "'))),2) " & _
                    "+  Right('0000' + rtrim(ltrim(convert(char(4),'" & pYr & "'))),4) " & _
                    "+  left(isnull('000001','') + space(6),6)  " & _
                    "+     left (isnull(b.BsrCode,'') + space(7),7) " & _
                    "+    Right('00000000000000000000' + rtrim(ltrim(convert(char(20),a.acno))),20) " & _
                    "+  left(isnull('A','') + space(1),1) " & _
                    "+     left(isnull(c.Name,'') + space(80),80) " & _
                    "+     Right('0000000000' + rtrim(ltrim(convert(char(10),C.code))),10) " & _
                    "+  left(isnull('','') + space(50),50) " & _
                    "+    case when c.RegistrationDate is null then space(8) else  Right('00' + rtrim(ltrim( " & _
                    " isnull(convert(char(2),day(c.RegistrationDate)),'')    " & _
                    "  )),2) +  Right('00' + rtrim(ltrim( " & _
                    " isnull(convert(char(2),month(c.RegistrationDate)),'') " & _
                    " )),2) +  Right('0000' + rtrim(ltrim(isnull(convert(char(4),year(c.RegistrationDate)),'')  )),4) end " & _
                    "+  isnull(case when  co.descr Like '%Sole Proprietorship%' then 'A' " & _
                    " when  co.descr like '%Firm%' then 'B' " & _
                    " when  co.descr like '%HUF%' then 'C' " & _
                    " when  co.descr like '%Private Ltd Company%' then 'D'  " & _
                    " when  co.descr like '%Public ltd Company%' then 'E' " & _
                    " when  co.descr like '%Society%' then 'F' " & _
                    " when  co.descr like '%Association%' then 'G' " & _
                    " when  co.descr like '%Trust%' then 'H' " & _
                    " when  co.descr like '%Liquidator%' then 'I' " & _
                    " end ,'Z') " & _
                    "+  left(isnull(c.RegistrationNo,'') + space(20),20) " & _
                    "+    left(isnull('','') + space(20),20) " & _
                    "+    left(isnull(c.PlaceRegistration,'') + space(20),20) " & _
                    "+    left(isnull(c.pan,'') + space(10),10) " & _
                    "+    left(isnull(c.ResAddress1,'') + space(45),45) " & _
                    "+   left(isnull(c.ResAddress2,'') + space(45),45) " & _
                    "+    left(isnull(c.ResAddress3,'') + space(45),45) " & _
                    "+    left(isnull(c.ResCity,'') + space(45),45) " & _
                    "+    left(isnull('','') + space(45),45) " & _
                    "+    Right('000000' + rtrim(ltrim(convert(char(6),isnull(C.ResPin,'')))),6) " & _
                    "+  left(isnull(c.ResPhone1,'') + space(30),30) " & _
                    "+    left(isnull(c.ResFax,'') + space(30),30) " & _
                    "+    left(isnull(c.EmailID,'') + space(50),50) " & _
                    "+    left(isnull(c.OfficeAddress1,'') + space(45),45) " & _
                    "+   left(isnull(c.OfficeAddress2,'') + space(45),45) " & _
                    "+    left(isnull(c.OfficeAddress3,'') + space(45),45) " & _
                    "+    left(isnull(c.OffCity,'') + space(45),45) " & _
                    "+    left(isnull('','') + space(45),45) " & _
                    "+    Right('000000' + rtrim(ltrim(convert(char(6),isnull(C.offPin,'')))),6) " & _
                    "+  left(isnull(c.offphone2,'') + space(30),30) " & _
                    "+    left(isnull(c.OffFax,'') + space(30),30) as Col1 " & _
                    " Into " & TempTable & " " & _
                    " from  Accounts a left outer join (select acno from  CBSTRN Group by acno ) t on t.acno=a.acno ,Branchmaster B,Customer c Left Outer Join Constitution co on co.code = c.Constitution " & _
                    " where (t.acno = a.acno or a.acno in(select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(CDate(pDate), False) & "' and '" & GetDateStringForSQL(CDate(pEndDate), False) & "'  and isnull(b.status,0) = 0 ) ) and  " & _
                    "c.code = a.customerNumber And a.acno between " & pFAcno & " and " & pTAcno & _
                    " and IsNull(a.status,0) <> 9 and IsNull(a.Authorised,0) = 0   and a.branchcode = b.code "

                ' For bank nature 11 or 20, only accounts with at least one signatory whose status
                ' is not 9 are kept.
                If getBankNature() = 11 OrElse getBankNature() = 20 Then
                    strSql = strSql & "  and a.acno in(select acno from signatories where isnull(status,0) <> 9 ) "
                End If

            End If
            ' Creates CBSLPE. Every query below reads from this table, so it must succeed before
            ' them.
            ExecuteQuery(strSql, True, 180)

            ' Rebuilds each record as characters 1-9 (type, month, year), then Auto zero-padded to
            ' six digits in place of the constant 000001 at 10-15, then the rest from position 16.
            ' For Auto 7 the padding expression yields ' 000007', and the substr keeps 000007.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select substr(col1,1,9) " & _
                    "|| substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )  " & _
                    " || substr(col1,16,893) from " & TempTable & " "
            Else
                ' Same splice in SQL Server syntax: Right('000000' + '7', 6) gives 000007 for Auto
                ' 7.
                strSql = "select substring(col1,1,9) " & _
                    "+ Right('000000' + rtrim(ltrim(convert(char(6),AUTO))),6)  " & _
                    " + substring(col1,16,893) from " & TempTable & " "
            End If

            ' dtCSV reads the raw CBSLPE rows, so csvFileCode still shows the constant 000001; the
            ' per-row sequence comes out separately as LineNumber from Auto. Each substring start
            ' and length matches the field widths laid out when the table was built.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle field split keeps month, year and file code as separate columns and
                ' has no date column.
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType, " & _
                    " subStr(col1,4,2) as cstMonth, " & _
                    " subStr(col1,6,4) as csvYear, " & _
                    " Auto as LineNumber, " & _
                    " subStr(col1,10,6) as csvFileCode, " & _
                    " subStr(col1,16,7) as csvBSRCode, " & _
                    " subStr(col1,23,20) as csvAcNo, " & _
                    " subStr(col1,43,1) as csvRelation, " & _
                    " subStr(col1,44,80) as csvAcName, " & _
                    " subStr(col1,124,10) as csvCustNo, " & _
                    " subStr(col1,134,50) as csvOccupation, " & _
                    " subStr(col1,184,8) as csvRegdate, " & _
                    " subStr(col1,192,1) as csvTypeOfConst, " & _
                    " subStr(col1,193,20) as csvRegNo, " & _
                    " subStr(col1,213,20) as csvRegAuthority, " & _
                    " subStr(col1,233,20) as csvRegPlace, " & _
                    " subStr(col1,253,10) as csvPAN, " & _
                    " subStr(col1,263,45) as csvAdd1, " & _
                    " subStr(col1,308,45) as csvAdd2, " & _
                    " subStr(col1,353,45) as csvAdd3, " & _
                    " subStr(col1,398,45) as csvAdd4, " & _
                    " subStr(col1,443,45) as csvAdd5, " & _
                    " subStr(col1,488,6) as csvPin, " & _
                    " subStr(col1,494,30) as csvPhone, " & _
                    " subStr(col1,524,30) as csvFAx, " & _
                    " subStr(col1,554,50) as csvEmail, " & _
                    " subStr(col1,604,45) as csvSecAdd1, " & _
                    " subStr(col1,649,45) as csvSecAdd2, " & _
                    " subStr(col1,694,45) as csvSecAdd3, " & _
                    " subStr(col1,739,45) as csvSecAdd4, " & _
                    " subStr(col1,784,45) as csvSecAdd5, " & _
                    " subStr(col1,829,6) as csvSecPin, " & _
                    " subStr(col1,835,30) as csvSecPhone, " & _
                    " subStr(col1,865,30) as csvSecFax " & _
                    " from CBSLPE ", "", True)
            Else
                '' Old - CTRCSVTYPE = 1 is NSStext Normal COm File
                '' New - CTRCSVTYPE = 2 is PKI DLL Encrypted Com File
                If (System.Configuration.ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper = "2" Then
                    ' Type 2 layout: drops the month, year and file-code columns and adds cstDate
                    ' from pEndDate; the remaining field offsets are unchanged.
                    dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                        " '" & strCurDate & "' as cstDate, " & _
                        " Auto as LineNumber, " & _
                        " substring(col1,16,7) as csvBSRCode, " & _
                        " substring(col1,23,20) as csvAcNo, " & _
                        " substring(col1,43,1) as csvRelation, " & _
                        " substring(col1,44,80) as csvAcName, " & _
                        " substring(col1,124,10) as csvCustNo, " & _
                        " substring(col1,134,50) as csvOccupation, " & _
                        "  substring(col1,184,8) as csvRegdate, " & _
                        " substring(col1,192,1) as csvTypeOfConst, " & _
                        " substring(col1,193,20) as csvRegNo, " & _
                        " substring(col1,213,20) as csvRegAuthority, " & _
                        " substring(col1,233,20) as csvRegPlace, " & _
                        " substring(col1,253,10) as csvPAN, " & _
                        " substring(col1,263,45) as csvAdd1, " & _
                        " substring(col1,308,45) as csvAdd2, " & _
                        " substring(col1,353,45) as csvAdd3, " & _
                        " substring(col1,398,45) as csvAdd4, " & _
                        " substring(col1,443,45) as csvAdd5, " & _
                        " substring(col1,488,6) as csvPin, " & _
                        " substring(col1,494,30) as csvPhone, " & _
                        " substring(col1,524,30) as csvFAx, " & _
                        " substring(col1,554,50) as csvEmail, " & _
                        " substring(col1,604,45) as csvSecAdd1, " & _
                        " substring(col1,649,45) as csvSecAdd2, " & _
                        " substring(col1,694,45) as csvSecAdd3, " & _
                        " substring(col1,739,45) as csvSecAdd4, " & _
                        " substring(col1,784,45) as csvSecAdd5, " & _
                        " substring(col1,829,6) as csvSecPin, " & _
                        " substring(col1,835,30) as csvSecPhone, " & _
                        " substring(col1,865,30) as csvSecFax " & _
                        " from CBSLPE ", "", True)
                Else
                    ' Any other CTRCSVTYPE value, including a missing setting, gives this layout:
                    ' cstDate plus csvFileCode, still without separate month and year columns.
                    dtCSV = OpenDataTable(" select substring(col1,1,3) as csvFileType, " & _
                        " '" & strCurDate & "' as cstDate, " & _
                        " Auto as LineNumber, " & _
                        " substring(col1,10,6) as csvFileCode, " & _
                        " substring(col1,16,7) as csvBSRCode, " & _
                        " substring(col1,23,20) as csvAcNo, " & _
                        " substring(col1,43,1) as csvRelation, " & _
                        " substring(col1,44,80) as csvAcName, " & _
                        " substring(col1,124,10) as csvCustNo, " & _
                        " substring(col1,134,50) as csvOccupation, " & _
                        "  substring(col1,184,8) as csvRegdate, " & _
                        " substring(col1,192,1) as csvTypeOfConst, " & _
                        " substring(col1,193,20) as csvRegNo, " & _
                        " substring(col1,213,20) as csvRegAuthority, " & _
                        " substring(col1,233,20) as csvRegPlace, " & _
                        " substring(col1,253,10) as csvPAN, " & _
                        " substring(col1,263,45) as csvAdd1, " & _
                        " substring(col1,308,45) as csvAdd2, " & _
                        " substring(col1,353,45) as csvAdd3, " & _
                        " substring(col1,398,45) as csvAdd4, " & _
                        " substring(col1,443,45) as csvAdd5, " & _
                        " substring(col1,488,6) as csvPin, " & _
                        " substring(col1,494,30) as csvPhone, " & _
                        " substring(col1,524,30) as csvFAx, " & _
                        " substring(col1,554,50) as csvEmail, " & _
                        " substring(col1,604,45) as csvSecAdd1, " & _
                        " substring(col1,649,45) as csvSecAdd2, " & _
                        " substring(col1,694,45) as csvSecAdd3, " & _
                        " substring(col1,739,45) as csvSecAdd4, " & _
                        " substring(col1,784,45) as csvSecAdd5, " & _
                        " substring(col1,829,6) as csvSecPin, " & _
                        " substring(col1,835,30) as csvSecPhone, " & _
                        " substring(col1,865,30) as csvSecFax " & _
                        " from CBSLPE ", "", True)
                End If
            End If

            ' The query chosen at 157 or 162 runs last, so the returned table holds only
            ' Col1-derived records, while dtCSV has already been filled.
            Return OpenDataTable(strSql, "", True)

        Catch ex As Exception
            ' Every failure above, including SQL errors, is rethrown through LANVOVEXError tagged
            ' with this method's name and gModuleName.
            Throw LANVOVEXError(ex, "GetCBSLPE", gModuleName, True)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Returns the single CBA control record, renumbered the same way as the LPE records. pDate
    ''' supplies month and year. pRepTyp, pRep, pOpr and dtCSV are not read by this method.
    ''' </summary>
    Function GetCBSCBA(ByVal pDate As Object, ByVal pRepTyp As String, ByVal pRep As String, ByVal pOpr As String, Optional ByRef dtCSV As DataTable = Nothing) As DataTable
        Dim strSql As String
        Dim strFromDt, strToDate As String
        Dim bankname As String
        Dim ary As Object
        Dim strCTRMon As String
        Dim strCTRYr As String
        Dim strFileCode As String
        Dim lineno As Integer
        Dim strMon As String
        Dim strCurDate As String
        Dim rsTrn As DataTable
        Dim ssimpleHdr As String
        Dim ssimpletrn As String

        Dim sComplexTrn01 As String
        Dim sComplexTempTrn01 As String

        Dim sComplexHdr As String
        Dim i1 As Integer
        Dim pYr As String
        Dim pMon As String
        Dim strFileCreditcode As String
        ' Created before the Try. Only the non-Oracle branch uses it, to take the bank name from
        ' ClientName1.
        Dim objHedder As New General.NewHeader(General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
        Try
            strMon = GetMonYearForDate(pDate)
            ary = Split(strMon, "|")
            pYr = ary(0)
            pMon = ary(1)

            TempTable = "CBSCBA"
            ' Clears any CBSCBA left over so the create or SELECT INTO can succeed; the Finally
            ' block drops it again after use.
            DeleteDummyTable(TempTable)

            '' Table Master 
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle path: cross joins BankParameters with BankMaster, giving one record per
                ' row pair, numbered by Rownum. The relation flag here is A. The address block and
                ' the trailing count fields are blank-filled.
                strSql = "  Create Table " & TempTable & " as " & _
                    "select cast(Rownum as Number(10)) AS Auto, " & _
                    "'CBA' ||  " & _
                    "'00000001' ||  " & _
                    "'CTL' ||  " & _
                    "'" & Right("00" & pMon, 2) & "' ||  " & Right("0000" & pYr, 4) & " ||  " & _
                    "substr(Bm.BankName || rpad(' ',80,' '),1,80) ||  " & _
                    "'A' ||   " & _
                    " substr(b.RBICode || rpad(' ',7,' '),1,7) ||  " & _
                    "'xxxxxxxxxx' ||  " & _
                    "substr(' ' || rpad(' ',80,' '),1,80) ||  " & _
                    "substr(' ' || rpad(' ',80,' '),1,80) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',45,' '),1,45) ||  " & _
                    "substr(' ' || rpad(' ',6,' '),1,6) ||  " & _
                    "substr(' ' || rpad(' ',30,' '),1,30) ||  " & _
                    "substr(' ' || rpad(' ',30,' '),1,30) ||  " & _
                    "substr(' ' || rpad(' ',50,' '),1,50) ||  " & _
                    "'N' ||  " & _
                    "'N' ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "'P' ||  " & _
                    "'1' ||   " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) ||  " & _
                    "substr(' ' || rpad(' ',10,' '),1,10) ||  " & _
                    "substr(' ' || rpad(' ',8,' '),1,8) as Col1 " & _
                    " from BankParameters B,BankMaster Bm "

            Else
                ' Single quotes in the bank name are doubled so the name can sit inside a SQL
                ' string literal.
                bankname = objHedder.ClientName1
                ' SQL Server path: one record per branch with brtype 1, combined with
                ' BankParameters. STR right-justifies with spaces, so pMon "3" gives " 3", not
                ' "03" as on Oracle. The relation flag here is D, and a missing RBI code becomes
                ' XXXXXXX. The address comes from that branch row. Each count field holds a row
                ' count left-justified in eight characters: brtype 6 branches, then CBSBRC,
                ' CBSACC, CBSTRN, CBSINP and CBSLPE. The query fails if any of those tables is
                ' absent.
                strSql = "  select IDENTITY(int, 1,1) AS Auto, " & _
                        "left(isnull('CBA','') + space(3),3) +   " & _
                        "left(isnull(STR('00000001', 8),'') + space(8),8) +     " & _
                        "left(isnull('CTL','') + space(3),3) +   " & _
                        "left(isnull(STR('" & pMon & "', 2),'') + space(2),2) +   " & _
                        "left(isnull(STR('" & pYr & "', 4),'') + space(4),4) +  " & _
                        "left(isnull('" & Replace(bankname, "'", "''") & "','') + space(80),80) +    " & _
                        "left(isnull('D','') + space(1),1) +    " & _
                        "left(isnull(convert(char(7), b.RBICode),'XXXXXXX') +  space(7),(7)) +      " & _
                        "left(isnull('XXXXXXXXXX','') + space(10),10) +    " & _
                        "left(isnull('','') + space(80),80) +    " & _
                        "left(isnull('','') + space(80),80) +   " & _
                        "left(isnull(BM.Name,'') + ' ' + isnull(BM.Address1,'') + space(45),45) +  " & _
                        "left(isnull(bm.Address2,'') + space(45),45) +    " & _
                        "left(isnull(bm.address3,'') + space(45),45) +   " & _
                        "left(isnull(bm.city,'') + space(45),45) +    " & _
                        "left(isnull(bm.state,'') + space(45),45) +    " & _
                        "left(isnull(convert (char(6),isnull(bm.pin,'')),'') + space(6),6) +    " & _
                        "left(isnull(bm.phone1,'') + space(30),30) +   " & _
                        "left(isnull(bm.fax,'') + space(30),30) +    " & _
                        "left(isnull(bm.email,'') + space(50),50) +   " & _
                        "left(isnull('N','') + space(1),1) +  " & _
                        "left(isnull('N','') + space(1),1) +   " & _
                        "left(isnull('0','') + space(8),8) +    " & _
                        "left(isnull('P','') + space(1),1) +   " & _
                        "left(isnull('1','') + space(1),1) +   " & _
                        "left(isnull((select convert(char(8),count(*)) from branchmaster where brtype = 6),'') + space(8),8) +    " & _
                        "left(isnull('0','') + space(8),8) +  " & _
                        "left(isnull((select convert(char(8),count(*)) from CBSBRC),'') + space(8),8) +    " & _
                        "left(isnull((select convert(char(8),count(*)) from CBSACC ),'') + space(8),8) +  " & _
                        "left(isnull((select convert(char(8),count(*)) from cbstrn ),'') + space(8),8) +    " & _
                        "left(isnull((select convert(char(8),count(*)) from cbsINP ),'') + space(8),8) +   " & _
                        "left(isnull((select convert(char(8),count(*)) from cbsLPE ),'') + space(8),8) +    " & _
                        "left(isnull('0000000000','') + space(10),10) +    " & _
                        "left(isnull('XXXXXXXX','') + space(8),8) as Col1  " & _
                        "Into " & TempTable & "  from BankParameters B,branchmaster bm where bm.brtype = 1 "
            End If
            ' Creates CBSCBA; the read-back below depends on it.
            ExecuteQuery(strSql, True, 180)

            ' Replaces positions 4-11 (the constant 00000001) with Auto and keeps characters from
            ' position 12, which start with CTL. On Oracle, Auto 1 becomes 00000001.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select substr(col1,1,3) " & _
                    "|| substr(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))), length(rpad(' ', 8, '0') || rtrim(ltrim(cast(AUTO as varchar2(8)))))-7 )   " & _
                    " || substr(col1,12,704) from " & TempTable & " "
            Else
                ' Here STR right-justifies Auto in eight characters with leading spaces, so Auto 1
                ' becomes "       1", unlike the zero-padded Oracle value.
                strSql = "select substring(col1,1,3) " & _
                "+ left(isnull(STR(cast(auto as varchar), 8),0) + space(8),8)  " & _
                " + substring(col1,12,704) from " & TempTable & " "
            End If
            ' The data is read into the returned DataTable before the Finally block drops CBSCBA.
            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError tagged with GetCBSCBA and gModuleName;
            ' the Finally block still runs.
            Throw LANVOVEXError(ex, "GetCBSCBA", gModuleName, True)
        Finally
            ' Drops whatever table TempTable names when it is non-empty. After the assignment
            ' above this is CBSCBA, so the control table never outlives the call.
            If TempTable <> "" Then DropTableExist(TempTable, True)
        End Try
    End Function

End Class
