' Builds Crystal Reports documents for several DCB and society reports: a year-wise overdue
' classification of loans and overdrafts, a property building tax register, an insurance register,
' and data queries for fixed-deposit estimated interest and society customers. Each report method
' builds SQL text, loads a DataTable through OpenDataTable and returns Nothing when no rows come
' back. When rows are found, it loads a numbered layout through clsCallReport, binds the table to
' the layout's first data table, fills text objects such as txtBrName from gStrRepHeader and
' txtUser from the user and terminal, and sets the ByRef blnData flag to True. The overdue report
' first runs a statement through ExecuteQuery and then reads its rows from a terminal-numbered
' table. All failures are passed through LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On
Imports VstlCKBarcode128
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Partial Public Class clsSociety
    Inherits clsCommon

#Region "DCB Report"
    ''' <summary>
    ''' Splits each account's net position into six columns by the year gap between mForDate and the
    ''' date reached by adding (numberofinst - dueinst) months to firstinstdate. Only mSlab indices
    ''' 1 through 6 are read, so the array must have at least seven elements. mAcType is a
    ''' comma-separated list of account-type codes, normalised by GetCodeListForSQL. blnData is
    ''' changed only when a report is produced; on an empty result it keeps the caller's value.
    ''' </summary>
    Public Function DCBLoanYearWiseODReport(ByRef blnData As Boolean, ByVal mForDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mSummary As Boolean, ByVal mSlab() As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim blnSummary As Boolean
        Dim strQry As String
        Dim dtBuilding As DataTable
        Dim objCallReport As New clsCallReport
        dtBuilding = New DataTable
        Dim mTableName As String
        ' With terminal 2, for example, the name is MS2, the same table name that the later select
        ' reads.
        mTableName = "MS" & mTerminalId
        DeleteDummyTable(mTableName)
        ' SQL Server and Oracle get separate query texts. The columns are the same, but the date
        ' arithmetic, null handling and outer-join syntax differ for each server. Any other DBType
        ' leaves strQry unset.
        If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

            ' overdue is dues minus receipts for base type 5 and the constant 1 for other types.
            ' Overduedate for base type 5 is firstinstdate plus Paidinstalment months, taken only
            ' while Dueinstalment exceeds Paidinstalment and the first instalment falls before
            ' mForDate. For example, 4 paid instalments give a date four months after the first
            ' instalment. For other types it is the latest Renewaldate from limitaccount rows
            ' whose status is not 9.
            strQry = "select a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname, " & _
                    "overdue=case when b.basetype=5  then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end, " & _
                    "c.firstinstdate, '" & mForDate.ToString(SQLDATEFORMAT(False)) & "' as WrDate, Overduedate =" & _
                    "case when b.basetype=5 then (select DateAdd(mm,  (Paidinstalment), firstinstdate) from Loandetails" & _
                    " where acno=c.acno and Dueinstalment>Paidinstalment and  firstinstdate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')" & _
                    " else (select  Max(Renewaldate) from limitaccount  where " & GetIsNullForSQL() & "(status,0)<>9 and acno=a.acno) end, " & _
                     " first= case when abs(datediff(yy,''" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  " & _
                    "then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end, " & _
                    " second=case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  < " & mSlab(2) & _
                    " and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  >= " & mSlab(1) & _
                    " then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end, "
            ' Each bucket holds receipts minus dues, so a shortfall shows as a negative amount. An
            ' account lands in at most one column, the one whose half-open range [mSlab(n-1),
            ' mSlab(n)) contains the year gap. With mSlab(1..6) = 1,3,5,7,10,15, a gap of 4 meets
            ' < 5 and >= 3 and goes to third.
            strQry = strQry & "third=case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  <  " & mSlab(3) & " " & _
                    " and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  >= " & mSlab(2) & _
                    "then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end, " & _
                    "Fourth=case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  < " & mSlab(4) & _
                    " and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  >= " & mSlab(3) & _
                    " then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end, " & _
                    "Five=case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  < " & mSlab(5) & _
                    " and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  >= " & mSlab(4) & _
                    " then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end, " & _
                    "six=case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  < " & mSlab(6) & _
                    "and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & " ',dateadd(mm,(c.numberofinst-c.dueinst),c.firstinstdate)))  >= " & mSlab(5) & _
                    " then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end," & _
                    "from accounts a,accounttype b,loandetails c  Where a.AcType = b.code And a.acno*= c.acno  and " & GetIsNullForSQL() & "(a.status,0)<>9 and b.code in (" & GetCodeListForSQL(mAcType) & ") "
        ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

            ' The Oracle form computes the year gap as the difference of the four-digit calendar
            ' years from TO_CHAR, not from elapsed time. A date late in one year and one early in
            ' the next therefore count as a gap of 1. ADD_MONTHS takes the place of DateAdd, and
            ' NVL takes the place of the null function.
            strQry = " select a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname, " & _
                     " " & _
                     "case when b.basetype=5  " & _
                     " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end as overdue, " & _
                     "c.firstinstdate, " & _
                     " " & "'" & GetDateStringForSQL(mForDate, False) & "' as WrDate, " & _
                     " " & _
                    " case when b.basetype=5 then (select " & _
                     " " & _
                     " ADD_MONTHS(firstinstdate, (Paidinstalment)) from Loandetails where acno=c.acno and Dueinstalment>Paidinstalment and  " & _
                     " " & _
                    "firstinstdate<'" & GetDateStringForSQL(mForDate, False) & "') else (select  Max(Renewaldate) from limitaccount  " & _
                     " " & _
                    "where  NVL (status,0)<>9 and acno=a.acno) end as Overduedate,  " & _
                     " " & _
                    " case when  " & _
                     " " & _
                    " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) < " & mSlab(1) & "  "

            ' first takes every gap below mSlab(1), including a gap of 0 when both dates fall in
            ' the same year.
            strQry = strQry + " then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end as first, " & _
                     " " & _
                    " case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                     " " & _
                    " <  " & mSlab(2) & "  and abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                     " "
            strQry = strQry & " >=  " & mSlab(1) & "  then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end as second, " & _
                     " " & _
                    " case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                     " "
            strQry = strQry & " <  " & mSlab(3) & "  " & _
                     " and abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) "
            strQry = strQry & " >=  " & mSlab(2) & " then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end as third, " & _
                     " " & _
                    " case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                     " "
            strQry = strQry & " <  " & mSlab(4) & "  and abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                             " "
            strQry = strQry & " >= " & mSlab(3) & "  then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end as Fourth, " & _
                             " " & _
                            " case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                             " "
            strQry = strQry & " <  " & mSlab(5) & " " & _
                             " and abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                             " "
            strQry = strQry & " >=  " & mSlab(4) & "  then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end as Five, " & _
                             " " & _
                             " case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                             " "
            strQry = strQry & " <  " & mSlab(6) & " and abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR( ADD_MONTHS(c.firstinstdate,(c.numberofinst-c.dueinst)),'YYYY')) " & _
                             " "
            ' The (+) on c.acno is Oracle's left outer join, so accounts without loan details
            ' still appear, with null loan columns.
            strQry = strQry & " >=  " & mSlab(5) & "  then (recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest) else 0 end as six " & _
                             "from accounts a,accounttype b,loandetails c  Where a.AcType = b.code And a.acno = c.acno(+)  " & _
                             " and  NVL (a.status,0)<>9  "
            ' GetCodeListForSQL throws on any non-numeric code, so a bad mAcType fails here before
            ' any SQL runs.
            strQry = strQry & " and b.code in (" & GetCodeListForSQL(mAcType) & ") "

        End If
        Try
            ' The built statement must run before the select below, because that select reads the
            ' rows this step leaves behind.
            ExecuteQuery(strQry, True, 180)
            ' A row is kept only when the six buckets sum to a net shortfall (below zero) and its
            ' Overduedate is before the report date. Rows are ordered by account number. A null
            ' Overduedate fails the comparison, so such a row is dropped.
            dtBuilding = OpenDataTable("Select * from MS2 where (first+second+third+fourth+five+six)<0  and Overduedate<'" & GetDateStringForSQL(mForDate, False) & "' order by acno", "", True)
            ' No qualifying rows means no report object; the caller gets Nothing and blnData is
            ' left untouched.
            If dtBuilding.Rows.Count <= 0 Then
                DCBLoanYearWiseODReport = Nothing
                Exit Function
            End If
            If blnSummary = True Then
                If objCallReport.GetReport(11102, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dtBuilding)
                    ' The column captions are built from the same slab bounds as the query. For
                    ' example, mSlab(1)=1 and mSlab(2)=3 give "UPto 1-Year" and "1 TO3-Year".
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtFirst"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UPto " & mSlab(1) & "-Year"
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSecond"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSlab(1) & " TO" & mSlab(2) & "-Year"
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtThird"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSlab(2) & " TO" & mSlab(3) & "-Year"
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtfourth"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSlab(3) & " TO" & mSlab(4) & "-Year"
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtfive"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSlab(4) & " TO" & mSlab(5) & "-Year"
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSix"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Above " & mSlab(5) & "-Year"
                    ' The summary title formats the date as dd/MM/yyyy. The detail title uses the
                    ' SQL date format from SQLDATEFORMAT(False), so the two titles can show the
                    ' date differently.
                    If mSummary Then
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Period-wise classification of Individual Overdue Loan & OverDraft (summary) as on : - " & mForDate.ToString("dd/MM/yyyy") & " MS 22"
                    Else
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Period-wise classification of Individual Overdue Loan & OverDraft as on : - " & mForDate.ToString(SQLDATEFORMAT(False)) & " MS 22"

                    End If


                End If

                ' txtBrName and txtUser are set after the slab captions. The user line joins user
                ' id and terminal, for example "ADMIN / 2".
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                DCBLoanYearWiseODReport = objCallReport.m_Report
                blnData = True
            End If

        Catch f_ex As Exception
            ' Every failure is rethrown through LANVOVEXError tagged with the method name and
            ' g_modName. Callers always receive an exception, never a partly built report.
            Throw LANVOVEXError(f_ex, "DCBLoanYearWiseODReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Normalises a comma-separated code list into a list of plain integers. Each piece is trimmed
    ''' and parsed as a Long with invariant culture, then written back, so " 5, 012" becomes "5,012"
    ''' parsed to "5,12". An empty piece, an empty string or non-digit text throws a
    ''' FormatException. A value outside the Long range throws an OverflowException.
    ''' </summary>
    Private Function GetCodeListForSQL(ByVal mCodes As String) As String
        Dim parts() As String = mCodes.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i).Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        ' The parsed pieces are joined with commas and no spaces, ready to go inside an SQL IN
        ' (...) list.
        Return String.Join(",", parts)
    End Function


    ''' <summary>
    ''' Lists premises-security tax records for accounts whose numbers lie between mFromNo and
    ''' mToNo, both ends included, skipping accounts with status 9. When mDateWise is set, it also
    ''' limits rows to a TaxRecDt range and uses layout 11113; otherwise it uses layout 11112. Both
    ''' layouts get the working date in their title.
    ''' </summary>
    Public Function DCBpropBuilding(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mDateWise As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mFromDt As Date
        Dim mToDt As Date
        Dim strQry As String
        Dim dtBuilding As DataTable
        Dim objCallReport As New clsCallReport
        dtBuilding = New DataTable

        ' A DBNull argument leaves the local at Date's default value. Otherwise the value goes
        ' through GetDateStringForSQL and is turned back into a Date implicitly, which Option
        ' Strict Off permits.
        If Not IsDBNull(mFromDate) Then mFromDt = GetDateStringForSQL(mFromDate, False)
        If Not IsDBNull(mToDate) Then mToDt = GetDateStringForSQL(mToDate, False)


        Try
            ' Account type c and account d give each premises row its type code, type name and
            ' party name. Inner joins drop premises rows that have no matching account.
            strQry = "  select c.alphacode as AcType,c.accountname, a.acno" & _
            ",   D.name as PartyName,a.TaxRecDt,a.taxpaidupto, " & _
            "   a.taxfrom,a.taxamount from     premisessecurity a,Accounts D, accounttype c  Where d.AcType = c.code " & _
            " and d.status<>9 and a.acno =d.acno     and a.acno between " & mFromNo & " and " & mToNo & ""

            ' The date range is added only for the date-wise layout. Without it, every tax record
            ' in the account range is listed.
            If mDateWise = True Then
                strQry = strQry & " and a.TaxRecDt between " & GetDateStringForSQL(mFromDt, False) & " and  " & GetDateStringForSQL(mToDt, False) & " "
            End If

            ' Sorting by account and then by receipt date keeps each account's tax records
            ' together in date order.
            strQry = strQry & " order by a.acno ,a.TaxRecDt"

            dtBuilding = OpenDataTable(strQry, "", True)

            ' An empty result returns Nothing and leaves blnData as the caller set it.
            If dtBuilding.Rows.Count <= 0 Then
                DCBpropBuilding = Nothing
                Exit Function
            End If

            ' The same data table feeds both layouts; only the layout number and the title text
            ' differ.
            If mDateWise Then
                If objCallReport.GetReport(11113, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dtBuilding)
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Tax On Prop Building  As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")

                End If
            Else
                If objCallReport.GetReport(11112, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dtBuilding)
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Tax On Prop Building(A/C Type Wise)  As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")

                End If
            End If

            ' Header and user text are set after either branch, so both layouts must contain
            ' txtBrName and txtUser objects.
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
            DCBpropBuilding = objCallReport.m_Report
            blnData = True

        Catch f_ex As Exception
            Throw LANVOVEXError(f_ex, "DCBpropBuilding", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists insurance policies for accounts between mFromNo and mToNo, both ends included,
    ''' skipping status 9. When mDateWise is set, it limits rows to an InsuranceDate range and uses
    ''' layout 11115; otherwise it uses layout 11114.
    ''' </summary>
    Public Function DCBInsuranceDetailRegister(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mDateWise As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mFromDt As Date
        Dim mToDt As Date
        Dim strQry As String
        Dim dtBuilding As DataTable
        Dim objCallReport As New clsCallReport
        dtBuilding = New DataTable

        If Not IsDBNull(mFromDate) Then mFromDt = GetDateStringForSQL(mFromDate, False)
        If Not IsDBNull(mToDate) Then mToDt = GetDateStringForSQL(mToDate, False)


        Try
            ' insurancetype and premiumamount are fixed as a blank string and 0 rather than read
            ' from a table. The left outer join to insurancecompanymaster keeps policies whose
            ' company code has no match, leaving InsCompany null. InsuranceDate and renewaldate
            ' are exposed as fromdate and todate.
            strQry = "  select d.alphacode as AcType,d.accountname,c.acno as acno,c.name" & _
            ", '' as insurancetype,    a.policyno,a.Insuranceamount, 0 as premiumamount,i.Descr as InsCompany,a.InsuranceDate as fromdate, " & _
            "    a.renewaldate as todate from accounts c, accounttype d, insurancemaster a left outer join insurancecompanymaster i on a.inscompcode = i.code " & _
            " Where   a.acno = c.acno And c.AcType = d.code  " & _
             " and c.status <>9   and a.acno between " & mFromNo & " and " & mToNo & ""

            ' The filter applies to the policy start date (InsuranceDate), not to the renewal
            ' date.
            If mDateWise = True Then
                strQry = strQry & " and a.InsuranceDate between " & GetDateStringForSQL(mFromDt, False) & " and  " & GetDateStringForSQL(mToDt, False) & ""
            End If

            ' Rows are ordered only by InsuranceDate, so policies from different accounts are
            ' interleaved by date.
            strQry = strQry & " order by a.InsuranceDate"

            dtBuilding = OpenDataTable(strQry, "", True)

            If dtBuilding.Rows.Count <= 0 Then
                DCBInsuranceDetailRegister = Nothing
                Exit Function
            End If

            ' Layout 11115 is the date-wise register and 11114 the account-type-wise one; both
            ' receive the same table.
            If mDateWise Then
                If objCallReport.GetReport(11115, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dtBuilding)
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Insurance Details   As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")

                End If
            Else
                If objCallReport.GetReport(11114, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                    objCallReport.m_Report.Database.Tables(0).SetDataSource(dtBuilding)
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Insurance Details (A/C Type Wise)  As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")

                End If
            End If

            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
            DCBInsuranceDetailRegister = objCallReport.m_Report
            blnData = True

        Catch f_ex As Exception
            Throw LANVOVEXError(f_ex, "DCBpropBuilding", g_modName, True)
        End Try
    End Function
#End Region
#Region "DCB Society FD Report"
    ''' <summary>
    ''' Returns fixed-deposit rows for accounts of base type 6 whose deposit status is not 9. Both
    ''' the account range and the deposit-number range are inclusive. Branch name, account type name
    ''' and the customer's residential address are joined in.
    ''' </summary>
    Public Function GetFDEstimatedInterest(ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDepNo As Integer, ByVal mToDepNo As Integer) As DataTable
        Dim strQuery As String
        Try
            ' All joins are inner joins, so a deposit is left out when its account lacks a branch,
            ' account-type or customer row. The order is account type, then account, then deposit
            ' number.
            strQuery = "Select B.Name as  BranchName, At.AccountName, C.ResAddress1, C.ResAddress2, C.ResAddress3, C.ResCity, " & _
                        " C.ResPin, A.BranchCode, A.Actype , A.acno, A.CurrencyCode, A.CustomerNumber, A.Name, D.DepositNumber, " & _
                        " D.ReceiptNumber, D.DepositAmount, D.DepositDate, D.PeriodMonth, D.PeriodDays, D.InterestIndicator, " & _
                        " D.InterestRate, D.InterestFrequency, D.MaturityAmount, D.MaturityDate " & _
                        " From Accounts A , DepositMaster D, AccountType At, BranchMaster B, Customer C " & _
                        " Where A.Basetype = 6 And A.Acno = D.Acno And D.Status <> 9 And A.Actype = At.Code And A.BranchCode = B.Code " & _
                        " And A.CustomerNumber = C.Code And D.Acno BetWeen " & mFromAcno & " and " & mToAcno & _
                        " And  D.DepositNumber Between " & mFromDepNo & " and " & mToDepNo & " Order By A.Actype, A.Acno, D.DepositNumber"
            GetFDEstimatedInterest = OpenDataTable(strQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDEstimatedInterest", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the CrDr values posted for one deposit on its deposit date. The transaction table is
    ''' chosen by GetTrnMonthTableName from the deposit date. The result can be empty or hold
    ''' several rows when more than one posting matches.
    ''' </summary>
    Public Function GetCRDRForFDEstimatedInterest(ByVal mDepositDate As Date, ByVal mAcno As Long, ByVal mDepNo As Integer) As DataTable
        Dim strQuery As String
        Try
            ' The TrnDate match is an exact equality on the date string, so postings on other days
            ' of the same month are not returned.
            strQuery = "Select CrDr From " & GetTrnMonthTableName(mDepositDate, True) & " Where Acno = " & mAcno & " and DepositNumber = " & mDepNo & " And TrnDate = '" & GetDateStringForSQL(mDepositDate, False) & "'"
            GetCRDRForFDEstimatedInterest = OpenDataTable(strQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCRDRForFDEstimatedInterest", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Renders a table the caller has already prepared with layout 10119. Unlike the DCB methods,
    ''' it sets no title, has no blnData flag and does no empty-row check.
    ''' </summary>
    Public Function FDEstimatedInterestReport(ByVal dtData As DataTable, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim objCallReport As New clsCallReport
            ' Only the header and user text objects are filled here; any other fields come from
            ' the columns of dtData.
            If objCallReport.GetReport(10119, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                objCallReport.m_Report.Database.Tables(0).SetDataSource(dtData)
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId

            End If
            FDEstimatedInterestReport = objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDEstimatedInterestReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns society customers, meaning those with BaseType 6, ordered by code. The code is
    ''' returned twice, once aliased as alphacode and once as Code, and Name is aliased as
    ''' AccountName, giving the same column names as account-type lists.
    ''' </summary>
    Public Function GetCustListForSociety() As DataTable
        Try
            Dim strQuery As String
            strQuery = "select code as alphacode,Name as AccountName, Code from Customer where BaseType in (" & 6 & ") order by code"
            GetCustListForSociety = OpenDataTable(strQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustListForSociety", g_modName, True)
        End Try
    End Function
#End Region

End Class
