' Builds two Crystal Reports for the core banking data layer: one lists the accounts of an
' employee's customers, and one lists loan transactions with guarantors. Each method follows the
' same order. It loads the report template through clsCallReport.GetReport, fills a DataTable from
' hand-built SQL, stops with blnData False and Nothing when no rows come back, writes header text
' objects, and binds the table to the report. The SQL switches between Oracle ROWNUM and TOP 1
' syntax based on DBType. Errors are rethrown through LANVOVEXError with the method name and
' g_modName.
Imports System
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Globalization
Imports System.Threading
Imports CrystalDecisions.CrystalReports.Engine

Imports System.Transactions

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Report Code Block 10216 - Employee's accountNo List"
    ''' <summary>
    ''' Returns the report for the accounts held by customers whose empid matches employeeCode, and
    ''' sets blnData to say whether any rows were found.
    ''' </summary>
    Public Function GetEmployeeAcList(ByRef blnData As Boolean, ByVal employeeCode As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL As String = Nothing
        Dim dt As New DataTable
        Dim objReport As New clsCallReport
        Dim langid As String = ""

        Try


            Dim uiCulture As System.Globalization.CultureInfo
            ' The UI culture name (for example "en-US") filters fdratepattern by langid, so the
            ' deposit description comes back in the caller's language.
            uiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            langid = uiCulture.TextInfo.CultureName

            ' If the template for report 10216 does not load, no query runs and dt stays the new
            ' empty table, so the row check below returns Nothing.
            If objReport.GetReport(10216, RptFileTypeEnum.Crystal, True) = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle form. Each joined block only matches its own basetype: 2 feeds the
                    ' saving columns, 3 the current columns, 6 the deposit columns, and 4 or 5 the
                    ' DebitRate (ratetype 2) and PenalRate (ratetype 3) subqueries. Columns for
                    ' any other basetype stay null. Quotes in employeeCode are doubled so the
                    ' literal stays closed.
                    strSQL = "select a.acno,a.name,a.basetype,crp.description savingDescr,crp.rate1 savingInterestRate, crp1.description CurrentDescr,crp1.rate1 currentIntRate, fp.descr fdDescription,dm.interestRate fdInterestRate, (select Rate1 from intratemaster where ratetype=2 and a.basetype in (4,5) and acno=a.acno and RowNum<=1) DebitRate, (select Rate1 from intratemaster where ratetype=3 and a.basetype in (4,5) and acno=a.acno and RowNum<=1) PenalRate " & _
           "from accounts a " & _
           " left outer join  accountmaster am on a.acno = am.acno and a.basetype=2 " & _
           "left outer join  accountmaster am1 on a.acno = am1.acno and a.basetype=3 " & _
           "left outer join creditratepattern crp on am.crpattern = crp.code and crp.saving=1 " & _
           "left outer join creditratepattern crp1 on am1.crpattern = crp1.code and crp1.Currentt=1 " & _
           "left outer join depositmaster dm on a.acno = dm.acno and a.basetype=6  " & _
           "left outer join fdratepattern fp on dm.interestPattern = fp.code and fp.langid='" & langid & "' " & _
           "where customernumber in (select code from customer where empid='" & Replace(employeeCode, "'", "''") & "') order by a.acno "
                Else
                    ' Same query for other databases, with TOP 1 in place of RowNum<=1 to keep
                    ' each rate subquery scalar.
                    strSQL = "select a.acno,a.name,a.basetype,crp.description savingDescr,crp.rate1 savingInterestRate, crp1.description CurrentDescr,crp1.rate1 currentIntRate, fp.descr fdDescription,dm.interestRate fdInterestRate, (select top 1 Rate1 from intratemaster where ratetype=2 and a.basetype in (4,5) and acno=a.acno) DebitRate, (select top 1 Rate1 from intratemaster where ratetype=3 and a.basetype in (4,5) and acno=a.acno) PenalRate " & _
           "from accounts a " & _
           " left outer join  accountmaster am on a.acno = am.acno and a.basetype=2 " & _
           "left outer join  accountmaster am1 on a.acno = am1.acno and a.basetype=3 " & _
           "left outer join creditratepattern crp on am.crpattern = crp.code and crp.saving=1 " & _
           "left outer join creditratepattern crp1 on am1.crpattern = crp1.code and crp1.Currentt=1 " & _
           "left outer join depositmaster dm on a.acno = dm.acno and a.basetype=6  " & _
           "left outer join fdratepattern fp on dm.interestPattern = fp.code and fp.langid='" & langid & "' " & _
           "where customernumber in (select code from customer where empid='" & Replace(employeeCode, "'", "''") & "') order by a.acno "

                End If
                dt = OpenDataTable(strSQL, "", True)
            End If
            ' The SQL is logged even when it stayed Nothing because the template failed to load.
            AddToLog("GetEmployeeAcList", strSQL)

            If dt.Rows.Count = 0 Then blnData = False : Return Nothing

            ' Header objects are looked up by name in the first section of PageHeaderArea1, so
            ' renaming them in the template breaks this code at run time.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Employee's Account List"

            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid + " / " & terminalid
            ' The date comes from the working date passed in, but the time is the machine's
            ' current time of day.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mworkingdate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

            objReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objReport.m_Report

        Catch FrmEx As Exception
            Throw LANVOVEXError(FrmEx, "GetEmployeeAcList", g_modName, True)
        End Try

    End Function

#End Region

#Region "Report Code Block 10218 - Loan Transaction List"

    ''' <summary>
    ''' Returns the loan transaction report for accounts from mFromAcno to mToAcno and transaction
    ''' dates from mStTrnDt to mEndTrnDt, both inclusive. The employee range is applied only when at
    ''' least one bound is non-zero.
    ''' </summary>
    Public Function GetLoanTransactionList(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mStTrnDt As Date, ByVal mEndTrnDt As Date, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, Optional ByVal mFEmpid As Integer = 0, Optional ByVal mTEmpid As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim aStr, bStr As String
        Dim objReport As New clsCallReport
        Try
            Dim dtTable, dtTableSub As DataTable
            ' Credit takes the first non-zero of RecPrinciple, RecInterest, RecPenal, RecCharges,
            ' and Debit does the same over the Due columns. TrnType checks all Rec columns before
            ' any Due column. So a row with RecPrinciple 0, RecInterest 150 and DuePrinciple 500
            ' gives Credit 150, Debit 500 and TrnType 'RecInterest'. A row where all are zero
            ' gives null in all three. Rows are excluded when account status is 9 or transaction
            ' status is non-zero, with nulls counted as 0. The employee bounds 0 and 0 add no
            ' filter; 5 and 10 add "c1.empid between 5 and 10".
            aStr = "select " & mFEmpid & " as EmpID,c1.empid, trn.AcNo,a.name,c.name Guarantor,trndate," & _
           "(" & GetIsNullForSQL() & "(ld.DuePrinciple,0) - " & GetIsNullForSQL() & "(ld.RecPrinciple,0)) LoanOutStd," & _
           "(" & GetIsNullForSQL() & "(ld.DueInterest,0) - " & GetIsNullForSQL() & "(ld.RecInterest,0)) IntOutStd," & _
           "ld.InstalmentAmount,case " & _
           " when " & GetIsNullForSQL() & "(trn.RecPrinciple,0) <> 0 then trn.RecPrinciple " & _
           " when " & GetIsNullForSQL() & "(trn.RecInterest,0) <> 0 then trn.RecInterest" & _
           " when " & GetIsNullForSQL() & "(trn.RecPenal,0) <> 0 then trn.RecPenal" & _
           " when " & GetIsNullForSQL() & "(trn.RecCharges,0) <> 0 then trn.RecCharges end Credit," & _
           " case when " & GetIsNullForSQL() & "(trn.DuePrinciple,0) <> 0 then trn.DuePrinciple " & _
           " when " & GetIsNullForSQL() & "(trn.DueInterest,0) <> 0 then trn.DueInterest" & _
           " when " & GetIsNullForSQL() & "(trn.DuePenal,0) <> 0 then trn.DuePenal" & _
           " when " & GetIsNullForSQL() & "(trn.DueCharges,0) <> 0 then trn.DueCharges end Debit," & _
           " case when " & GetIsNullForSQL() & "(trn.RecPrinciple,0) <> 0 then 'RecPrinciple'" & _
           " when " & GetIsNullForSQL() & "(trn.RecInterest,0) <> 0 then 'RecInterest'" & _
           " when " & GetIsNullForSQL() & "(trn.RecPenal,0) <> 0 then 'RecPenal'" & _
           " when " & GetIsNullForSQL() & "(trn.RecCharges,0) <> 0 then 'RecCharges'" & _
           " when " & GetIsNullForSQL() & "(trn.DuePrinciple,0) <> 0 then 'DuePrinciple'" & _
           " when " & GetIsNullForSQL() & "(trn.DueInterest,0) <> 0 then 'DueInterest'" & _
           " when " & GetIsNullForSQL() & "(trn.DuePenal,0) <> 0 then 'DuePenal'" & _
           " when " & GetIsNullForSQL() & "(trn.DueCharges,0) <> 0 then 'DueCharges' end TrnType" & _
           " from trnloandetails trn,loandetails ld,accounts a " & _
           " left outer join suretyaccount sa on a.acno=sa.acno and sa.acno in (select " & _
           IIf(DBType = DataBaseTypeEnum.Oracle, "", "Top 1") & _
           " acno from suretyaccount where acno = a.acno " & _
           IIf(DBType = DataBaseTypeEnum.Oracle, " and RowNum<=1", "") & ")" & _
           " left outer join suretymaster sm on sa.suretycode=sm.auto" & _
           " left outer join customer c on sm.custno = c.code" & _
           " Left outer join customer c1 on c1.code = a.customernumber " & _
           " where trn.acno = ld.acno and trn.acno=a.acno " & _
           " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(trn.status,0)=0 " & _
           " and trn.acno between " & mFromAcno & " and " & mToAcno & _
           " and trn.trndate between '" & GetDateStringForSQL(mStTrnDt, False) & "' and '" & GetDateStringForSQL(mEndTrnDt, False) & "'" & _
           IIf(mFEmpid = 0 AndAlso mTEmpid = 0, "", " and c1.empid between " & mFEmpid & " and " & mTEmpid) & " order  by trn.acno,trn.trndate"
            ' The data is queried before the template is loaded, so an empty range returns early
            ' without touching the report.
            dtTable = OpenDataTable(aStr, dtTable, "", True)

            If dtTable.Rows.Count <= 0 Then blnData = False : Return Nothing

            If objReport.GetReport(10218, RptFileTypeEnum.Crystal, True) Then
                ' Any failure while setting header text is swallowed, so a template missing one of
                ' these named objects still produces the report.
                Try
                    CType(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "LOAN TRANSACTION LIST BETWEEN " & mStTrnDt.ToString("dd/MM/yyyy") & " AND " & mEndTrnDt.ToString("dd/MM/yyyy")
                    CType(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    CType(objReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
            Else
                ' When the template does not load, blnData is not assigned here.
                Return Nothing
            End If
            objReport.m_Report.Database.Tables(0).SetDataSource(dtTable)
            ' Guarantors for the subreport are fetched for every surety account in the account
            ' range, with no date or employee filter, ordered by account and then surety code.
            bStr = "select c.name Guarantor,sa.Acno from suretyaccount sa left outer join suretymaster sm on sa.suretycode=sm.auto  left outer join customer c on sm.custno = c.code  where sa.acno between " & mFromAcno & " and " & mToAcno & " order by sa.Acno,sa.SuretyCode"
            dtTableSub = OpenDataTable(bStr, "", True)
            ' The subreport must be named "Guarantor" in the template, and its first table
            ' receives these rows.
            objReport.m_Report.OpenSubreport("Guarantor").Database.Tables(0).SetDataSource(dtTableSub)
            blnData = True
            ' The result is returned by assigning to the function name; the statements after it
            ' only clear local references.
            GetLoanTransactionList = objReport.m_Report
            dtTable = Nothing
            objReport = Nothing

        Catch FrmEx As Exception
            Throw LANVOVEXError(FrmEx, "GetLoanTransactionList", g_modName, True)
        End Try

    End Function
#End Region

End Class
