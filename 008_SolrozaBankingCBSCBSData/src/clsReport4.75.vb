' Builds three branch-level Crystal Reports documents: a Swarojgar credit card summary, a list of
' invalid inward clearing records, and a list of loan appraisal charges. Each method first loads a
' numbered report template through clsCallReport.GetReport. It then builds SQL text from its
' parameters, logs it with AddToLog and fills a DataTable through OpenDataTable. The DataTable is
' bound to the report's first table, and page-header text objects are overwritten with titles,
' gStrRepHeader and the user/terminal pair. The ByRef blnData flag tells the caller whether a
' report with rows came back, and exceptions are wrapped by LANVOVEXError and rethrown.
Imports System.Data.OracleClient
Imports System.Web
Imports System.Web.UI
Imports iCBSEnums.clsEnumFactory
Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports Functions

Imports System.Data.Common

Partial Public Class clsReport4
    Inherits clsCommon

#Region "   Modul Level Variables   "

#End Region

    ''' <summary>
    ''' Produces a two-row summary for one branch. Row 1 counts cards opened on or before
    ''' preQuaterDate and row 2 counts cards opened during the quarter. For example, with
    ''' preQuaterDate 31-Mar and quaterDate 30-Jun, row 1 takes accounts opened by 31-Mar and still
    ''' open at 31-Mar, and row 2 takes accounts opened 1-Apr to 30-Jun and still open at 30-Jun.
    ''' </summary>
    Public Function GetSwarojgarCreditCardReport(ByRef blnData As Boolean, ByVal basetype As Short, ByVal pFAcType As Integer, ByVal PTAcType As Integer, ByVal preQuaterDate As Date, ByVal quaterDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal mbranchName As String, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sqlstr As New StringBuilder
        Dim objReport As New clsCallReport
        Dim strQuaterDate As String = ""
        Dim strPreQuaterDate As String = ""
        Dim mdt As DataTable
        Try
            ' The query is built and run only when template 13417 loads.
            If objReport.GetReport(13417, Enums.EnumClass.RptFileTypeEnum.Reports, True) Then
                strQuaterDate = GetDateStringForSQL(quaterDate, False)
                strPreQuaterDate = GetDateStringForSQL(preQuaterDate, False)

                ' Count and Sum have no GROUP BY, so this select yields a single aggregated row;
                ' basetype is echoed as a column and SrNo 1 marks its position in the report.
                sqlstr.Append(" select " & basetype & " basetype,1 SrNo,'S.C.C. issued upto the beginning of the quater.' Particulars, Count(a.Acno) NoofCards,Sum(Amount) Amount  ")
                ' Status 9 accounts stay in the count only if their closing date is after the
                ' previous quarter date, so cards closed later are still counted as issued at that
                ' date.
                sqlstr.Append(" from accounts a inner join limitaccount l on (a.status <> 9 or (a.status =9 and a.closingdate > '" & strPreQuaterDate & "')) and a.acno = l.acno ")
                ' Only rows with authorised = 0 are counted, and the account type range is
                ' inclusive at both ends.
                sqlstr.Append(" where a.basetype=" & basetype & " and a.authorised=0 and a.actype between " & pFAcType & " and " & PTAcType)
                'If previous quater date is 31-march then S.C.C. issued upto the end of the quater will always have Openingdate <= 31-March 
                sqlstr.Append(" and a.openingdate <= '" & strPreQuaterDate & "' and a.branchcode= " & mbranchcode)
                ' The two selects carry different SrNo values, so UNION keeps both rows even when
                ' their counts and amounts match.
                sqlstr.Append(" union  ")
                sqlstr.Append(" select " & basetype & " basetype,2 SrNo,'S.C.C. issued during quater ended ' + '" & quaterDate.ToString("dd/MM/yyyy") & "' Particulars, Count(a.Acno) NoofCards,Sum(Amount) Amount ")
                ' For the quarter row the closure cutoff moves to the quarter end date instead of
                ' the previous quarter date.
                sqlstr.Append(" from accounts a inner join limitaccount l on (a.status <> 9 or (a.status =9 and a.closingdate > '" & strQuaterDate & "')) ")
                sqlstr.Append(" and a.acno = l.acno ")
                sqlstr.Append(" where a.basetype=" & basetype & " and a.authorised=0 and a.actype between " & pFAcType & " and " & PTAcType)
                ' Starting one day after preQuaterDate keeps that date in row 1 only, so no card
                ' is counted in both rows.
                sqlstr.Append(" and a.openingdate between '" & GetDateStringForSQL(preQuaterDate.AddDays(1), False) & "' and '" & strQuaterDate & "' ")
                sqlstr.Append(" and a.branchcode= " & mbranchcode)
                AddToLog("GetSwarojgarCreditCardReport", sqlstr.ToString)
                mdt = OpenDataTable(sqlstr.ToString, "", True)

                If mdt.Rows.Count = 0 Then
                    blnData = False
                    GetSwarojgarCreditCardReport = Nothing
                    Exit Function
                End If
                ' The combined result feeds the template's first database table, so the column
                ' aliases above must match that table's fields.
                objReport.m_Report.Database.Tables(0).SetDataSource(mdt)
                ' The header objects are looked up by name in the first section of
                ' PageHeaderArea1; renaming them in the template breaks these casts.
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "  Details regarding Swarojgar Credit Card issued from the Branch As On " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("branchName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Name of Branch : " & mbranchName
            End If
            blnData = True
            GetSwarojgarCreditCardReport = objReport.m_Report
        Catch ex As Exception
            ' The method name and g_modName are passed along with the original exception to
            ' LANVOVEXError, and its result is rethrown.
            Throw LANVOVEXError(ex, "GetSwarojgarCreditCardReport", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists inward clearing file rows with status 9 that belong to the given branch and whose file
    ''' date falls in the inclusive FromDate–ToDate range.
    ''' </summary>
    Public Function GetIndClearingInvalidRecords(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SqlStr As New StringBuilder
        Dim dtReport As New DataTable
        Dim objReport As New clsCallReport
        Try
            If objReport.GetReport(13414, Enums.EnumClass.RptFileTypeEnum.Reports, True) Then
                SqlStr.Append(" SELECT Auto,FlDate,FlAmt,FlChqNo,FlTrnCd,Remarks ")
                ' The file carries clearing bank and branch codes rather than the internal branch
                ' code, so branchmaster maps ownbankcd/OwnBrCd to its selfbankclg/selfbranchclg
                ' columns, and B.code then filters on mbranchcode.
                SqlStr.Append(" from inwardclearingfile i inner join branchmaster b on i.ownbankcd=b.selfbankclg and OwnBrCd=b.selfbranchclg ")
                SqlStr.Append(" where i.status = 9 and  B.code=" & mbranchcode)
                SqlStr.Append(" and i.FlDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' ")

            Else
                ' If template 13414 cannot be loaded, blnData is cleared and no report is
                ' returned.
                blnData = False
                GetIndClearingInvalidRecords = Nothing
                Exit Function
            End If


            AddToLog("GetIndClearingInvalidRecords", SqlStr.ToString)
            dtReport = OpenDataTable(SqlStr.ToString, "", True)

            ' An empty result also returns Nothing with blnData False, so callers must check the
            ' flag before using the document.
            If dtReport.Rows.Count = 0 Then
                blnData = False
                GetIndClearingInvalidRecords = Nothing
                Exit Function
            End If
            objReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
            ' The dates are formatted with the en-US culture, so the month abbreviations in the
            ' title are English whatever the thread's culture is.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Inward Clearing Invalid Records  For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True

            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndClearingInvalidRecords", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists loans in the FromACNo–ToACNo range that have a non-zero appraisal charge. It joins
    ''' TrnLoanDetails to LoanDetails and Accounts, then to a transaction table through DailyAuto =
    ''' Auto, so only charges whose transaction falls in the date range are included.
    ''' </summary>
    Public Function GetLoanAppraisalChargesReport(ByRef blnData As Boolean, ByVal Currencycode As String, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr As String
        Dim mds As New DataTable
        Dim mDest As New DataTable
        Dim objReport As New clsCallReport
        Dim strLanguage As String = ""
        Dim stracheader As New DataTable

        Dim SQLFirstTable As String = ""
        Dim [clng] As System.Globalization.CultureInfo
        [clng] = System.Threading.Thread.CurrentThread.CurrentUICulture
        strLanguage = [clng].TextInfo.CultureName
        Try
            If objReport.GetReport(13419, Enums.EnumClass.RptFileTypeEnum.Reports, True) Then
                ' The filter is shared by every select below. It applies the inclusive account and
                ' date ranges and the branch code, and it keeps only transactions whose Status is
                ' null or 0, using the database's null-replacement function from GetIsNullForSQL.
                Dim strWhere As String = " And TLD.AcNo Between " & FromACNo & " And " & ToACNo & " And TLD.TrnDate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "' And DT.BranchCode = " & mbranchcode & " And " & GetIsNullForSQL() & "(DT.Status,0) = 0 "
                ' Picks the transaction source by date. A single date equal to the working date
                ' reads DailyTransactions. A single earlier date reads the month table that
                ' GetTrnMonthTableName returns for it.
                If FromDate = ToDate Then
                    If FromDate = mworkingdate Then
                        SQLFirstTable = "DailyTransactions"
                    Else
                        SQLFirstTable = GetTrnMonthTableName(FromDate, True)
                    End If
                    SQLStr = " Select TLD.AcNo, A.Name As AccountName, LA.Principle As LoanAmount, A.OPeningDate As SanctionDate, TLD.AppraisalCharges " & _
                            " From TrnLoanDetails TLD, LoanDetails LA, Accounts A, " & SQLFirstTable & " DT " & _
                            " Where TLD.AcNo = LA.AcNo " & _
                            " And TLD.AcNo = A.Acno " & _
                            " And TLD.DailyAuto = DT.Auto " & _
                            " and dt.acno=a.acno " & _
                            " And " & GetIsNullForSQL() & "(TLD.AppraisalCharges,0) <> 0 " & _
                            strWhere
                Else
                    ' For a date range, the month table chosen from FromDate is combined with
                    ' DailyTransactions in the UNION below.
                    SQLFirstTable = GetTrnMonthTableName(FromDate, True)
                    ' UNION drops identical rows, so a charge found in both sources appears once.
                    SQLStr = " Select TLD.AcNo, A.Name As AccountName, LA.Principle As LoanAmount, A.OPeningDate As SanctionDate, TLD.AppraisalCharges " & _
                                " From TrnLoanDetails TLD, LoanDetails LA, Accounts A, " & SQLFirstTable & " DT " & _
                                " Where TLD.AcNo = LA.AcNo " & _
                                " And TLD.AcNo = A.Acno " & _
                                " and dt.acno=a.acno " & _
                                " And TLD.DailyAuto = DT.Auto " & _
                                " And " & GetIsNullForSQL() & "(TLD.AppraisalCharges,0) <> 0 " & _
                                strWhere & _
                                " Union " & _
                                " Select TLD.AcNo, A.Name As AccountName, LA.Principle As LoanAmount, A.OPeningDate As SanctionDate, TLD.AppraisalCharges " & _
                                " From TrnLoanDetails TLD, LoanDetails LA, Accounts A, DailyTransactions DT " & _
                                " Where TLD.AcNo = LA.AcNo " & _
                                " And TLD.AcNo = A.Acno " & _
                                " And TLD.DailyAuto = DT.Auto " & _
                                " and dt.acno=a.acno " & _
                                " And " & GetIsNullForSQL() & "(TLD.AppraisalCharges,0) <> 0 " & _
                                strWhere
                End If
            Else
                ' If template 13419 is not loaded, blnData is cleared and Exit Function leaves the
                ' return value as Nothing.
                blnData = False
                Exit Function
            End If
            AddToLog("GetLoanAppraisalChargesReport", SQLStr)
            mds = OpenDataTable(SQLStr, "", True)
            ' With no matching rows the function also returns Nothing, with blnData False.
            If mds.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If
            ' After binding, txtRepTitle shows the date range, for example "Loan Appraisal Charges
            ' For Date : 01/04/2024 to 30/04/2024" for an April range.
            objReport.m_Report.Database.Tables(0).SetDataSource(mds)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Loan Appraisal Charges For Date : " & FromDate.ToString("dd/MM/yyyy") & " to " & ToDate.ToString("dd/MM/yyyy")
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & userid & " / " & terminalid
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoandisbursementReport", g_modName, True)
        End Try
    End Function


End Class
