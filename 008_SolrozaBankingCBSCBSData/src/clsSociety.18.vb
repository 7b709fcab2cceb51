' Builds three Crystal Reports documents from SQL queries: a demand, collection and recovery
' statement for loan accounts, a period-wise classification of fixed deposits, and a list of loans
' against term deposits. Each function runs its query through OpenDataTable and returns Nothing
' with blnData False when no rows come back. Otherwise it loads a report template through
' clsCallReport.GetReport, binds the DataTable as the first table's data source, and fills text
' objects and formula fields. Only the demand function computes figures in memory before binding.
' Exceptions are wrapped by LANVOVEXError with g_modName and rethrown.
Option Strict Off
Option Explicit On


Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsSociety
	Inherits clsCommon
	
    Public Function GetDemandCollectionRecovery(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mWorkingDate As Date, _
                                                ByVal UserId As String, ByVal TerminalId As Integer, ByVal branchid As Integer, ByVal mactype As String, ByVal mdetail As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQL As String = "" : Dim mAmount As String = ""
        Dim crpt As New clsCallReport
        Dim dTable As New DataTable, drec As DataRow
        Dim dTablerec As New DataTable, VarCr As DataRow
        Dim mReportFile As String = ""
        Try
            ' ld.overdue1 is aliased six times to create placeholder columns (cdemand, ademand,
            ' crecover, arecover, recover, agrecover) that the row loop overwrites. mactype is
            ' spliced into an IN list, so it must be a comma-separated list of account type codes.
            ' Rows whose account status is 9 are excluded, with a null status treated as 0.
            mSQL = " select d.code as branchcode, d.name as BrName," & _
                   "am.acno as acno,b.name,b.actype, " & _
                   " am.clearbalance as rbal,ld.numberofinst,c.category," & _
                   "ld.instfrequency as instfreq, " & _
                   " ld.dueprinciple,ld.dueinterest,ld.duecharges,ld.recprinciple, " & _
                   " ld.recinterest ,ld.reccharges, ld.overdue1 as overdue, t.accountname, " & _
                   " t.alphacode,ld.overdue1 as cdemand,ld.overdue1 as ademand,ld.overdue1 as crecover, " & _
                   " ld.overdue1 as arecover, ld.overdue1 as recover,ld.overdue1 as agrecover, " & _
                   " ld.nextinstdate , ld.instalmentamount as installmentamount,t.CurrencyCode " & _
                   " from accountmaster am,accounts b,customer c,loandetails ld ,accounttype t, branchmaster d " & _
                   " Where am.acno = b.acno And b.CustomerNumber = c.Code " & _
                   " and am.acno = ld.acno And b.AcType = t.code And b.CurrencyCode = t. CurrencyCode and b.branchcode = d.code " & _
                   " And " & GetIsNullForSQL() & "(b.Status,0) <> 9 and b.basetype = 5 " & _
                   " and t.code in (" & mactype & " )"
            dTable = OpenDataTable(mSQL, "", True)

            ' blnData is ByRef, so the caller learns from it whether a report was produced.
            If dTable.Rows.Count <= 0 Then blnData = False : Return Nothing

            For Each drec In dTable.Rows

                ' Placeholders are cleared first, so any figure not set by a branch below stays 0
                ' rather than carrying the overdue1 value.
                drec("cdemand") = 0 : drec("ademand") = 0 : drec("crecover") = 0
                drec("arecover") = 0 : drec("agrecover") = 0 : drec("recover") = 0


                ' The recovery query is built only when the from date equals the working date, and
                ' DateTime.Compare also compares the time part. It sums amounts in
                ' dailytransactions for this account between the two dates, restricted to crdr
                ' below 4 and type below 26.
                If DateTime.Compare(mFromDate, mWorkingDate) = 0 Then
                    mAmount = "select sum(amount) as recover from dailytransactions " & _
                                           "where acno = " & drec("acno") & " and trndate between '" & _
                                             GetDateStringForSQL(mFromDate, False) & "' and '" & _
                                             GetDateStringForSQL(mToDate, False) & "' and crdr <4 and type < 26 "


                End If
                dTablerec = New DataTable
                dTablerec = OpenDataTable(mAmount, "", True)
                ' Sums rows with a non-null recover into the row's recover column. SUM over no
                ' matching rows gives one null row, which leaves recover at 0.
                If dTablerec.Rows.Count > 0 Then
                    For Each VarCr In dTablerec.Rows
                        If Not IsDBNull(VarCr("recover")) = True Then
                            drec("recover") = drec("recover") + VarCr("recover")
                        End If
                    Next
                End If
                ' Nulls are zeroed so the late-bound arithmetic below (Option Strict Off) does not
                ' meet DBNull.
                If IsDBNull(drec("DuePrinciple")) Then drec("DuePrinciple") = 0
                If IsDBNull(drec("DueInterest")) Then drec("DueInterest") = 0
                If IsDBNull(drec("DueCharges")) Then drec("DueCharges") = 0
                If IsDBNull(drec("RecPrinciple")) Then drec("RecPrinciple") = 0
                If IsDBNull(drec("RecInterest")) Then drec("RecInterest") = 0
                If IsDBNull(drec("RecCharges")) Then drec("RecCharges") = 0

                ' Overdue is total due minus total received, floored at 0. For example, due 8000
                ' and received 3000 give 5000. Received 9000 gives -1000, which becomes 0.
                drec("overdue") = drec("DuePrinciple") + drec("DueInterest") + drec("DueCharges")
                drec("overdue") = drec("overdue") - (drec("RecPrinciple") + drec("RecInterest") + drec("RecCharges"))
                If drec("overdue") < 0 Then drec("overdue") = 0

                If (IsDBNull(drec("NextInstDate"))) Then
                    drec("cdemand") = 0
                ElseIf drec("NextInstDate") >= mFromDate And drec("NextInstDate") <= mToDate Then
                    ' Current demand is whole instalment periods in the date span times the
                    ' instalment amount, capped at overdue. For a 30-day span, InstFreq 7 and an
                    ' instalment of 1000, Int(30/7)=4 gives 4000. With overdue 3000 it is capped
                    ' to 3000. A span of InstFreq days or fewer leaves cdemand at 0.
                    If DateDiff(DateInterval.Day, mFromDate, mToDate) > drec("InstFreq") Then
                        drec("cdemand") = Int(DateDiff(DateInterval.Day, mFromDate, mToDate) / drec("InstFreq")) * drec("installmentamount")
                        If drec("cdemand") > drec("overdue") Then
                            drec("cdemand") = drec("overdue")
                        End If
                    End If
                Else
                    drec("cdemand") = 0
                End If

                ' ademand is whatever overdue remains beyond the current demand, never negative.
                drec("ademand") = IIf(drec("overdue") > drec("cdemand"), drec("overdue") - drec("cdemand"), 0)

                ' When ademand is positive, arecover takes the recovered amount up to overdue.
                ' Otherwise it stays 0.
                If drec("ademand") > 0 Then drec("arecover") = IIf(drec("overdue") > drec("recover"), drec("recover"), drec("overdue"))

                ' crecover takes what is recovered beyond arecover, capped at cdemand. For
                ' example, overdue 5000, cdemand 2000 and recover 6000 give ademand 3000 and
                ' arecover 5000. Then 6000 > 7000 is false, so crecover = 6000-5000 = 1000.
                drec("crecover") = IIf(drec("recover") > drec("arecover"), IIf(drec("recover") > drec("cdemand") + drec("arecover"), drec("cdemand"), drec("recover") - drec("arecover")), 0)

                ' agrecover is any recovery left after crecover and arecover. In the example
                ' above, 6000 is not greater than 6000, so it is 0.
                drec("agrecover") = IIf(drec("recover") > drec("crecover") + drec("arecover"), drec("recover") - (drec("crecover") + drec("arecover")), 0)

            Next

            ' GetReport returns False when the template cannot be loaded, and the function then
            ' reports no data.
            If crpt.GetReport(11117, EnumClass.RptFileTypeEnum.Rpt, True) Then
                crpt.m_Report.Database.Tables(0).SetDataSource(dTable)
                ' mdetail toggles suppression of Section3 and Section7 together, which switches
                ' the same template between detail and summary output.
                If mdetail = True Then
                    crpt.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = False
                    crpt.m_Report.ReportDefinition.Sections("Section7").SectionFormat.EnableSuppress = False
                Else
                    crpt.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = True
                    crpt.m_Report.ReportDefinition.Sections("Section7").SectionFormat.EnableSuppress = True
                End If
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Demand Collection And Recovery " & IIf(mdetail = True, "Detail", "Summary") & " statment with Non-Overdue From Date " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & ""
            Else
                blnData = False : Return Nothing
            End If

            blnData = True
            Return crpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDemandCollectionRecovery", g_modName, True)
        End Try
    End Function

    Public Function GetDCBPeriodWiseClassification(ByRef blnData As Boolean, ByVal mForDate As Date, _
      ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mSummary As Boolean, ByVal mSlab() As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQL As String = ""
        Dim crpt As New clsCallReport
        Dim dTable As New DataTable
        Try

            ' maturityAmount adds interestamount to depositamount only when interestindicator is
            ' 1. WrDate carries mForDate as a formatted string into each row for the report. Here
            ' mAcType is matched against alphacode, not code, so callers pass alphacode values.
            mSQL = " select a. acno,c.name as PName,b.code as AcCode,b.alphacode,b.accountname,    a.maturitydate,case when interestindicator=1 then   (a.depositamount+a.interestamount) else a.depositamount end AS maturityAmount,  '" & mForDate.ToString(SQLDATEFORMAT(False)) & "' as WrDate from depositmaster a,accounttype b ,Accounts c  Where c.actype  = b.code  " & vbTab & "and a.acno=c.acno  and " & GetIsNullForSQL() & "(c.status,0)<>9" & _
    "  and b.alphacode in (" & mAcType & ") order by a.acno"

            dTable = OpenDataTable(mSQL, "", True)
            If dTable.Rows.Count <= 0 Then blnData = False : Return Nothing
            ' blnData becomes True only inside this branch. If GetReport fails, the function ends
            ' with its default Nothing result.
            If crpt.GetReport(11106, EnumClass.RptFileTypeEnum.Rpt, True) Then
                crpt.m_Report.Database.Tables(0).SetDataSource(dTable)
                If mSummary = True Then
                    CType(crpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Period-wise classification of Fixed Deposits (Summary) as on : - " & mForDate.ToString("dd/MM/yyyy")
                Else
                    CType(crpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Period-wise classification of Fixed Deposits as on : - " & mForDate.ToString("dd/MM/yyyy")
                End If
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader

                ' mSlab(1) to mSlab(5) are month boundaries, and index 0 is unused, so the array
                ' needs an upper bound of at least 5. Each boundary is multiplied by 30 to give a
                ' day count for formula fields f1 to f5. For example, mSlab(1)=3 gives "90".
                crpt.m_Report.DataDefinition.FormulaFields.Item("f1").Text = CStr(mSlab(1) * 30)
                crpt.m_Report.DataDefinition.FormulaFields.Item("f2").Text = CStr(mSlab(2) * 30)
                crpt.m_Report.DataDefinition.FormulaFields.Item("f3").Text = CStr(mSlab(3) * 30)
                crpt.m_Report.DataDefinition.FormulaFields.Item("f4").Text = CStr(mSlab(4) * 30)
                crpt.m_Report.DataDefinition.FormulaFields.Item("f5").Text = CStr(mSlab(5) * 30)

                ' The six column captions use the same boundaries in months. The first covers up
                ' to mSlab(1), each middle one covers the range from the previous boundary
                ' (exclusive) to the next (inclusive), and the last covers above mSlab(5).
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtFirst"), TextObject).Text = "UPto " & CStr(mSlab(1)) & "-Month"
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtSecond"), TextObject).Text = ">" & CStr(mSlab(1)) & " <= " & CStr(mSlab(2))
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtThird"), TextObject).Text = ">" & CStr(mSlab(2)) & " <= " & CStr(mSlab(3))
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtFour"), TextObject).Text = ">" & CStr(mSlab(3)) & " <= " & CStr(mSlab(4))
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtfive"), TextObject).Text = ">" & CStr(mSlab(4)) & " <= " & CStr(mSlab(5))
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtSix"), TextObject).Text = "Above " & CStr(mSlab(5)) & "-Month"

                GetDCBPeriodWiseClassification = crpt.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPeriodWiseClassificationRegister", g_modName, True)
        End Try
    End Function

    Public Function GetDCBLoanAgainstTermDeposit(ByRef blnData As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, _
   ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal msummary As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQL As String = ""

        Dim crpt As New clsCallReport
        Dim dTable As New DataTable
        Try
            ' Each deposit is joined through Lien (acno and Depositnumber) to the loan account in
            ' lienforaccount. From there it reaches loandetails, limitaccount and that loan's
            ' accountmaster balance. LoanAcType is the loan account's type alphacode, found by
            ' nested subqueries. LoanIntrate is a constant 0 column. Deposit, account and limit
            ' rows with status 9 are excluded, and mAcType filters on the deposit account type
            ' code.
            mSQL = " select a.acno,ac.name,b.code as Accode,b.alphacode,b.AccountName,ac.openingdate, " & _
                "    a.depositamount,a.interestrate,a.maturitydate,a.lienreference, " & _
                "   (select alphacode from accounttype where code=(select actype from accounts where acno=l.acno)) AS LoanAcType , " & _
                "   l.principle,lm.sanctiondate,c.clearbalance as LoanBalance,0 as LoanIntrate" & _
        "   from depositmaster a,accounttype b,accountmaster c,loandetails l,limitaccount lm,Lien LMR , Accounts ac " & _
        " Where Ac.Actype = b.code  and  a.acno = ac.acno and   a.Acno = lmr.Acno And " & _
        "lmr.lienforaccount = l.Acno and a.Depositnumber=lmr.Depositnumber   and c.acno=lmr.lienforaccount and l.acno=lm.acno " & _
        " and a.Status <> 9 And ac.Status <> 9 and lm.Status <> 9  and b.code in (" & mAcType & ")  order by a.acno "

            dTable = OpenDataTable(mSQL, "", True)
            If dTable.Rows.Count <= 0 Then blnData = False : Return Nothing

            ' Unlike the first function, a failed GetReport here leaves blnData unchanged and
            ' returns the default Nothing.
            If crpt.GetReport(11108, EnumClass.RptFileTypeEnum.Rpt, True) Then
                crpt.m_Report.Database.Tables(0).SetDataSource(dTable)
                ' msummary changes only the title wording. The template and data are the same in
                ' both cases.
                If msummary = True Then
                    CType(crpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Against Term Deposits  (Summary) as on : - " & mWorkingDate.ToString("dd/MM/yyyy")
                Else
                    CType(crpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Against Term Deposits as on : - " & mWorkingDate.ToString("dd/MM/yyyy")
                End If
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                CType(crpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                GetDCBLoanAgainstTermDeposit = crpt.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBLoanAgainstTermDeposit", g_modName, True)
        End Try
    End Function

End Class
