' Builds a fixed-width report line per qualifying account into the scratch table ARFRPT, then
' returns those lines with a running line number and also fills a column-split copy for CSV
' export. The table is dropped first, then filled by one statement: Oracle uses CREATE TABLE AS
' SELECT with Rownum, and SQL Server uses SELECT INTO with IDENTITY. Both the returned rows and
' dtCSV come from that table, so the fill query must run before either is read. The shared
' TempTable name and DBType decide which table and which SQL dialect every step uses.
Option Strict Off
Option Explicit On

Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class dSTRCashTransfer
#Region "Common Code -- Leave it as is"
    Inherits clsCommon
#End Region

#Region " Class Level Declarations "
#End Region

#Region "STR RULE GREATER THAN 5 LACS DAILY CREDIT AND DEBIT(AGGREGATE)"

    ''' <summary>
    ''' Account numbers are filtered with BETWEEN, so pFAcno and pTAcno are both included. pDate
    ''' supplies the header month and year and starts the freeze-date window. dtCSV is filled by
    ''' reference, while the return value carries the numbered report lines.
    ''' </summary>
    Function GetCBSRPTNEW(ByVal pDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, Optional pEndDate As Object = Nothing, Optional ByRef dtCSV As DataTable = Nothing, Optional ByVal mReportSrNo As Int16 = 0) As DataTable
        Dim mDropTable As String
        Try
            ' The code takes element 0 of the split result as the year and element 1 as the month.
            Dim mMonYear As String = GetMonYearForDate(CType(pDate, Date))
            Dim mMonthYear As Object = Split(mMonYear, "|")
            Dim mYear As String = mMonthYear(0)
            Dim mMonth As String = mMonthYear(1)
            ' The SQL Server CSV queries name ARFRPT literally rather than using TempTable, so
            ' this value and those queries must change together.
            TempTable = "ARFRPT"

            ''Create dummy table name. If that exists then delete 
            DeleteDummyTable(TempTable)
            ' Q first holds the statement that fills the table and is later reused for the final
            ' select.
            Dim Q As String
            If DBType = DataBaseTypeEnum.Oracle Then

                ' Each Oracle line is 213 characters: 'RAC' (1-3), month (4-5), year (6-9),
                ' '000001' (10-15), BSR code (16-22), account (23-42), name (43-122), base type
                ' (124 is constitution, 123 is base type), opening date DDMMYYYY (125-132), 'A'
                ' (133), and four 20-digit turnovers. Base types 2, 3 and 4 map to A, B and C; any
                ' other value gives Z through NVL. Account and turnovers are zero-padded by
                ' prefixing a space and 19 zeros, then keeping the last 20 characters; for
                ' example, 12345 becomes fifteen zeros followed by 12345. The Government Owned
                ' undertaking pattern is tested before the broader Government pattern, so those
                ' customers get D rather than C.
                Q = " Create Table " & TempTable &
                    " as select cast(Rownum as Number(10)) AS Auto, " &
                    " " &
                    " 'RAC' ||   " &
                    "'" & Right("00" & mMonth, 2) & "' ||  " &
                    Right("0000" & mYear, 4) & " ||  " &
                    " '000001' || " &
                    "  substr(b.BSRCode || rpad(' ',7,' '),1,7) || " &
                    " substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(a.Acno as varchar2(20)))))-19 ) || " &
                    " substr(a.Name || rpad(' ',80,' '),1,80) || " &
                    " NVL(case " &
                    " when  a.baseType = 2 " &
                    " then 'A' " &
                    " When  a.baseType = 3 " &
                    " then 'B' " &
                    " When a.baseType = 4 " &
                    " then 'C' " &
                    " end  " &
                    " ,'Z')" &
                    " ||  NVL(case " &
                    " when  co.descr Like '%Individual%' then 'A' " &
                    "  when  co.descr like '%Legal Person/Entity Excluding%' then 'B' " &
                    " when  co.descr like '%Central/ State Government Owned undertaking%' then 'D' " &
                    " when  co.descr like '%Central/ State Government%' then 'C'" &
                    " end ,'Z') || " &
                        " to_char(a.OpeningDate,'DD') || " &
                        "  to_char(a.OpeningDate,'MM') || " &
                        "  to_char(a.OpeningDate,'YYYY') || " &
                        " 'A' || " &
                    "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrTurnOver,0) as number(10)),'.','') as varchar2(20)))))-19 ) || " &
                    "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrTurnOver,0)  as number(10)),'.','') as varchar2(20)))))-19 ) || " &
                    "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.CrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 ) || " &
                    "substr(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))), length(rpad(' ', 20, '0') || rtrim(ltrim(cast(replace(cast(round(am.DrCashTurnOver,0)   as number(10)),'.','') as varchar2(20)))))-19 )  as Col1 " &
                    " from " & _
                                  " Accounts a ," & _
                                  "BranchMaster B ," & _
                                      " AccountMaster am ," & _
                                      "Customer c Left Outer Join Constitution co on co.code = c.Constitution " & _
                                  " where a.acno in (select acno from ARFTRN) " & _
                                  "and a.acno = am.acno  " & _
                                  "and NVL(a.status,0) <> 9 " & _
                                  "and NVL(a.Authorised,0)  = 0 " & _
                               "and  a.branchCode = b.code " & _
                                  "and a.acno between " & pFAcno & " and " & pTAcno & " " & _
                                  "and c.Code = a.CustomerNumber "
            Else
                ' Without an end date the freeze window collapses to the single day pDate.
                If pEndDate Is Nothing Then pEndDate = pDate
                'Added Datetime filter of Freeaz Date between and Account Open Date
                'Freez date
                Q = "select Distinct IDENTITY(int, 1,1) AS Auto, " &
                " " &
                " left(isnull('RPT','') + space(3),3) + " & _
                "   Right('00' + rtrim(ltrim(convert(char(2),'" & mMonth & "'))),2) + " & _
                "   Right('0000' + rtrim(ltrim(convert(char(4),'" & mYear & "'))),4) + " & _
                "   left(isnull('000001','') + space(6),6) +  " & _
                "   right(space(20) + rtrim(ltrim(convert(char(20),a.Acno))),20) + " & _
                "   left(isnull(a.Name,'') + space(80),80) +  " & _
                "   left(isnull('LQ','') + space(2),2) +  " & _
                "   left(isnull('','') + space(100),100) + " & _
                "   left(isnull('','') + space(100),100) + " & _
                "   left(isnull('','') + space(100),100) + " & _
                "   left(isnull('N','N') + space(1),1) + " & _
                "   left(isnull('N','N') + space(1),1) + " & _
                "   left(isnull('N','N') + space(1),1) + " & _
                "   left(isnull('N','N') + space(1),1) + " & _
                "   left(isnull('N','N') + space(1),1) + " & _
                "   left(isnull('R','R') + space(1),1) + " & _
                "   left(isnull('','') + space(250),250) + left(isnull('XX','XX') + space(2),2) +   " & _
                "   left(isnull('C','C') + space(1),1) + " & _
                "   left(isnull('N','N') + space(1),1) +" &
                "  left(isnull((select top 1 b.freezreason from AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(CType(pDate, Date), False) & "' and '" & GetDateStringForSQL(CType(pEndDate, Date), False) & "'  and isnull(b.status,0) = 0),'') + space(4000),4000) + " &
                "   left(isnull('','') + space(4000),4000)   " & _
                " as Col1 " &
                " Into " & TempTable &
                "  from  Accounts a" &
                " left outer join " &
                "  ARFTRN t on a.acno =t.acno " &
                "  left outer join accountmaster am  on a.acno = am.acno " &
                " ,BranchMaster B , " &
                   "Customer c " &
                " where (t.acno = a.acno or " &
                " a.acno in (select b.acno from accounts a,AccountFreez b where a.acno =b.acno and a.status <> 9 and a.Status = 10 and b.FreezDate Between '" & GetDateStringForSQL(CType(pDate, Date), False) & "' and '" & GetDateStringForSQL(CType(pEndDate, Date), False) & "'  and isnull(b.status,0) = 0))  " &
                " and (IsNull(a.status,0) <> 9 or (isnull(a.status,0)=9 and a.closingdate >='" & CType(pDate, Date).ToString(SQLDATEFORMAT(False)) & "'))  and Isnull(a.Authorised,0)  = 0 " &
                " and  a.branchCode = b.code " &
                " and a.acno between " & pFAcno & " and " & pTAcno & _
                " and c.Code = a.CustomerNumber "
            End If

            ' Every later read depends on this statement. In the SQL Server line, 'RPT' takes 1-3,
            ' month 4-5, year 6-9, '000001' 10-15, space-padded account 16-35, name 36-115, 'LQ'
            ' 116-117, three blank 100-character fields 118-417, five 'N' flags 418-422, 'R' 423,
            ' a blank 250-character field 424-673, 'XX' 674-675, 'C' 676, 'N' 677, the freeze
            ' reason 678-4677, and a blank field 4678-8677. An account qualifies when it appears
            ' in ARFTRN or has an active status-10 freeze in the window. It must also be unclosed,
            ' or closed on or after pDate.
            ExecuteQuery(Q, True, 180)
            DeleteDummyTable(mDropTable)
            ' The first 15 characters are rebuilt so that each line carries its own sequence
            ' number instead of the fixed '000001'.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Characters 1-9 are kept, then Auto is zero-padded to 6 using the same last-N
                ' trick (Auto 7 gives 000007), then the rest of the line from position 16 follows.
                Q = "select substr(col1,1,9) || substr(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))), length(rpad(' ', 6, '0') || rtrim(ltrim(cast(AUTO as varchar2(6)))))-5 )  || substr(col1,16,212)" & _
                    " from " & TempTable & " "
            Else
                ' Auto is space-padded to 6 and a constant 1 to 8. The line then continues from
                ' position 16, so the 'RPT', month, year and '000001' prefix is dropped.
                Q = "select  Right(space(6) + rtrim(ltrim(convert(char(6),AUTO))),6) +Right(space(8) + rtrim(ltrim(convert(char(8),1))),8)  " & _
                  " + substring(col1,16,231)  " & _
                    " from " & TempTable
            End If

            'CSV with LineNumber
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Each column cuts col1 at the Oracle positions laid out above, and LineNumber
                ' repeats Auto so CSV rows match the returned lines.
                dtCSV = OpenDataTable(" select subStr(col1,1,3) as csvFileType," & _
                        " subStr(col1,4,2) as cstMonth," & _
                        " subStr(col1,6,4) as csvYear," & _
                        " Auto as LineNumber," & _
                        " subStr(col1,10,6) as csvFileCode," & _
                        "subStr(col1,16,7) as csvBSRCode," & _
                        "subStr(col1,23,20) as csvAcNo," & _
                        "subStr(col1,43,80) as csvAcName," & _
                        "subStr(col1,123,1) as csvBasetype," & _
                        " subStr(col1,124,1) as csvInstitute," & _
                        "subStr(col1,125,8) as csvOpdate," & _
                        "subStr(col1,133,1) as csvRiskCat," & _
                        "subStr(col1,134,20) as csvCrTurnOver," & _
                        "subStr(col1,154,20) as csvDrTurnOver," & _
                        "subStr(col1,174,20) as csvCrCashTurnOver," & _
                        "subStr(col1,194,20) as csvDrCashTurnOver" & _
                        " from " & TempTable, "", True)
            ElseIf (ConfigurationManager.AppSettings("CTRCSVTYPE") & "").ToUpper() = "2" Then
                ' Both report-number columns carry mReportSrNo. The remaining columns cut col1 at
                ' the SQL Server positions, so csvLeaInf reads the 'R' at 423 and csvRem1 reads
                ' the freeze reason.
                dtCSV = OpenDataTable(" select  Auto as LineNumber," &
                        "'" & mReportSrNo & "' as csvRepSrNo," &
                        "'" & mReportSrNo & "' as csvRepSrNo1, " &
                        " substring(col1,36,80) as csvAcName, " &
                        "  substring(col1,116,2) as csvAlert,  " &
                        "  substring(col1,118,100) as csvAlertInd1,  " &
                        "  substring(col1,218,100) as csvAlertInd2,  " &
                        "  substring(col1,318,100) as csvAlertInd3,  " &
                        "  substring(col1,418,1) as csvType1,  " &
                        "  substring(col1,419,1) as csvType2,  " &
                        "  substring(col1,420,1) as csvType3,  " &
                        "  substring(col1,421,1) as csvType4,  " &
                        "  substring(col1,422,1) as csvType5,  " &
                        "  substring(col1,678,4000) as csvRem1  , " & _
                        "substring(col1,4678,4000) as csvRem2  , " & _
                        "substring(col1,423,1) as csvLeaInf,  " &
                        "  substring(col1,424,250) as csvLeaDet,  " &
                        "  substring(col1,674,2) as csvRating, " &
                        " substring(col1,676,1) as csvCov,  " &
                        "  substring(col1,677,1) as csvAddDoc from ARFRPT", "", True)
            Else
                ' This query is identical to the CTRCSVTYPE = 2 branch, so either setting yields
                ' the same CSV columns.
                dtCSV = OpenDataTable(" select  Auto as LineNumber," &
                                      "'" & mReportSrNo & "' as csvRepSrNo," &
                                      "'" & mReportSrNo & "' as csvRepSrNo1, " &
                                      " substring(col1,36,80) as csvAcName, " &
                                      "  substring(col1,116,2) as csvAlert,  " &
                                      "  substring(col1,118,100) as csvAlertInd1,  " &
                                      "  substring(col1,218,100) as csvAlertInd2,  " &
                                      "  substring(col1,318,100) as csvAlertInd3,  " &
                                      "  substring(col1,418,1) as csvType1,  " &
                                      "  substring(col1,419,1) as csvType2,  " &
                                      "  substring(col1,420,1) as csvType3,  " &
                                      "  substring(col1,421,1) as csvType4,  " &
                                      "  substring(col1,422,1) as csvType5,  " &
                                      "  substring(col1,678,4000) as csvRem1  , " & _
                                      "substring(col1,4678,4000) as csvRem2  , " & _
                                      "substring(col1,423,1) as csvLeaInf,  " &
                                      "  substring(col1,424,250) as csvLeaDet,  " &
                                      "  substring(col1,674,2) as csvRating, " &
                                      " substring(col1,676,1) as csvCov,  " &
                                      "  substring(col1,677,1) as csvAddDoc from ARFRPT", "", True)

            End If
            ' The result is untitled; callers get the numbered lines here and the split columns
            ' through dtCSV.
            Return OpenDataTable(Q, "", True)
        Catch ex As Exception
            ' The error is wrapped through LANVOVEXError with the module name and rethrown, so no
            ' partial result is returned.
            Throw LANVOVEXError(ex, "GetCBSACCNEW", gModuleName, True)
        Finally
        End Try

    End Function

#End Region

End Class
