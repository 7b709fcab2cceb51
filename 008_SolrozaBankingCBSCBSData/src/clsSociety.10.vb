' Produces Crystal Reports documents for overdue, demand and security registers. Each public
' function builds an SQL string from its filters, loads the rows with OpenDataTable, and returns
' Nothing when no row comes back. Otherwise it asks clsCallReport.GetReport for a numbered layout,
' binds the rows to the layout's first database table, fills the title, branch-header, user and
' selection text objects, and sets the ByRef blnData flag to True. GetIsNullForSQL,
' GetDateStringForSQL and DBType branches supply text that differs between SQL Server and other
' databases, and BuildSqlInList turns a comma-separated filter string into an SQL IN list.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb
Imports System.Transactions

Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Lists GovtCertSecurity rows that mature between mFromDate and mToDate, for account numbers
    ''' mFromNo to mToNo inclusive, and binds them to layout 11035.
    ''' </summary>
    Public Function DCBGovtCertSecurityReport(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsReport As New clsCallReport
        Dim rsTemp As New DataTable
        Dim strQuery As String

        Try

            ' The ISNULL-style wrapper treats a null Status as 0, so only rows whose status is
            ' exactly 9 drop out. Both BETWEEN ranges are inclusive, and mFromNo and mToNo are
            ' written with CStr.
            strQuery = "select a.acno as Accountno,b.Alphacode,c.Name,a.*,b.accountname from GovtCertSecurity a,Accounttype b " & _
                " ,Accounts c Where a.acno = c.acno " & _
                "And c.actype = b.code And " & GetIsNullForSQL() & "(a.Status,0) <> 9  and a.MaturityDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'" & _
                " and c.acno between " & CStr(mFromNo) & " and " & CStr(mToNo) & _
                " order by a.acno"
            ' The third argument to OpenDataTable is True here, as in every query in this class.
            rsTemp = OpenDataTable(strQuery, "", True)
            ' An empty result returns Nothing without touching blnData, so the caller must set it
            ' to False beforehand to tell "no data" apart from a built report.
            If rsTemp.Rows.Count <= 0 Then
                DCBGovtCertSecurityReport = Nothing : Exit Function
            End If
            ' If GetReport fails, the function still returns Nothing and blnData keeps its
            ' incoming value, so both the "no rows" and "no layout" cases look the same to the
            ' caller.
            If clsReport.GetReport(11035, EnumClass.RptFileTypeEnum.RPT_RDLC, True) Then
                ' The DataTable is bound to table 0 of the layout, so the query's column aliases
                ' (Accountno, Alphacode, Name and so on) must match that table's fields.
                clsReport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Due Date Register (NSC) Date From : " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & ""
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The user text is the user id and terminal number joined by " / ", for example
                ' "admin / 3".
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Acno Between " & CStr(mFromNo) & " - " & CStr(mToNo)
                DCBGovtCertSecurityReport = clsReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError, tagged with the method name and
            ' g_modName.
            Throw LANVOVEXError(ex, "DCBGovtCertSecurityReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists loan accounts (account type basetype 5) opened between mFromDate and mToDate whose
    ''' types fall between mFromType and mToType. Each listed account still has principal, interest
    ''' or charges unpaid, and the rows are grouped by the customer's office for layout 11037.
    ''' </summary>
    Public Function DCBListOfStaff(ByRef blnData As Boolean, ByVal mFromType As Integer, ByVal mToType As Integer, ByVal mFromDate As Date, _
                                     ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
                                     ByVal mWorkingDate As DateTime, ByVal mCompanyCode As Integer, ByVal mSelection As String, ByVal mSelection1 As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsReport As New clsCallReport
        Dim rsTemp As New DataTable
        Dim strQuery As String

        Try

            ' CO.Description labels each row with the office name taken from Company.
            strQuery = "select CO.Description as Office,a.code,a.Name,c.alphacode,b.Acno as Acno,c.AccountName, "
            ' Outstanding principal is negated, so 1,000 due and 400 received shows as -600.
            strQuery = strQuery & "  (l.dueprinciple-l.recPrinciple)*-1 as DuePrinciple, "
            ' When the account master's interestinddr is 0, interest is dueInterest minus
            ' recInterest from loandetails. Otherwise the stored interestind7 value is used as it
            ' is. The alias is dueChateges, and the layout's field name must match that spelling.
            strQuery = strQuery & "  case when am.interestinddr=0  then (l.dueInterest-l.recInterest) " & _
                " else am.interestind7 end as DueINterest, " & _
                " (l.dueCharges-l.reccharges) as  dueChateges,l.instalmentAmount from customer a,accounts b,accounttype c," & _
                "loandetails l,Company Co  , AccountMaster am Where b.acno = am.acno and a.code = b.customernumber and a.office=co.Code " & _
                " And b.AcType = c.code And b.Acno = l.Acno And c.basetype = 5 " & _
                " and (l.dueprinciple+l.dueInterest  +l.dueCharges)-(l.recPrinciple+l.recInterest+l.reccharges)>0 " & _
                " and b.openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'" & _
                " and b.actype  between " & mFromType & " and " & mToType

            ' For an Integer, Nothing means 0. A company code of 5 limits rows to that company,
            ' while 0 lists every customer whose office is not an empty string.
            If mCompanyCode <> Nothing Then
                strQuery = strQuery & " and co.code = " & mCompanyCode & " Order by a.office,b.Acno"
            Else
                strQuery = strQuery & " and a.office<>'' Order by a.office,b.Acno"
            End If


            ' The ORDER BY is added in both branches above, so rows always arrive sorted by office
            ' and then account number.
            rsTemp = OpenDataTable(strQuery, "", True)
            If rsTemp.Rows.Count <= 0 Then
                DCBListOfStaff = Nothing : Exit Function
            End If
            If clsReport.GetReport(11037, EnumClass.RptFileTypeEnum.RPT_RDLC, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Demand List For Staff Register As on Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                ' mSelection is passed by the caller and shown as it is; the function does not
                ' build it.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSelection
                ' txtSelection1 is filled only when a company code was given. With 0 it keeps
                ' whatever text the layout holds.
                If mCompanyCode <> Nothing Then
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSelection1
                End If
                DCBListOfStaff = clsReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBListOfStaff", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists loan accounts that still owe money, are behind on instalments and carry a debit clear
    ''' balance. The OD column measures the overdue part selected by mOdSel. The rows are filtered
    ''' by an account range, and also by society when mAcSocOpt is not 1, then bound to layout
    ''' 11038.
    ''' </summary>
    Public Function DCBStatementOfOverDueReport(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mSociety As String, ByVal mAcSocOpt As Integer, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mOdSel As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsReport As New clsCallReport
        Dim rsTemp As New DataTable
        Dim strQuery As String

        Try

            strQuery = "select a.code,a.alphacode,a.AccountName,b.acno as Acno,ac.Name,b.clearbalance, "
            ' Only values 1, 2 and 3 add an OD column: 3 is total unpaid principal, interest and
            ' charges, 1 is principal only, and 2 is interest. Any other value adds no OD column.
            If mOdSel = 3 Then
                'Ther are being pulled directly from LoanDetails Table instead of FromOverDue History for present date

                strQuery = strQuery & " -((c.dueprinciple+c.dueinterest+c.dueCharges)-(c.Recprinciple+c.Recinterest+c.RecCharges)) as OD, "

            ElseIf mOdSel = 1 Then

                ' Negated like option 3, so 2,000 due and 500 received gives -1,500.
                strQuery = strQuery & " -(c.dueprinciple-c.Recprinciple) as OD,"

            ElseIf mOdSel = 2 Then

                ' Same interest rule as in DCBListOfStaff: loandetails figures when interestinddr
                ' is 0, otherwise the stored interestind7. This value is not negated.
                strQuery = strQuery & " case when b.interestinddr=0 then (c.dueInterest-c.recInterest) " & _
                    " else b.interestind7 end as OD, "

            End If

            ' The two branches return the same columns. SQL Server uses alias=expression, DATEADD
            ' and the ISNULL wrapper, while the other branch uses AS aliases, add_months and nvl.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                ' DueDate moves Firstinstdate forward by paidinstalment × InstFrequency / 30
                ' months. For example, 4 paid instalments at frequency 30 give 120 / 30 = 4
                ' months. IntRecTDt is the earliest intApplyDate in interestMaster with a positive
                ' NetAmount for the account.
                strQuery = strQuery & " (c.Dueinstalment-c.paidinstalment) as ODInst, " & _
                    " DueDate=dateadd(Month,((c.paidinstalment * c.InstFrequency)/ 30 ),c.Firstinstdate), " & _
                    "  IntRecTDt=(select min(intApplyDate) from interestMaster where acno=b.acno " & _
                    " and NetAmount>0),ac.Customernumber,  " & _
                    GetIsNullForSQL() & "(d.status,0) as ABNStatus,Auto=Case when d.status=1 then d.Auto end,ABNRemark= d.classification, " & _
                    "effectivedate=npadate  from accounttype a,accountmaster b,loandetails c ,inpaparameter d, Accounts ac  " & _
                    "Where ac.acno = b.acno and a.code = ac.AcType and d.code = " & GetIsNullForSQL() & "(npacode,1) And b.acno = c.acno  and " & GetIsNullForSQL() & "(ac.status,0)<>9 and " & GetIsNullForSQL() & "(d.status,0)=1 "

            Else

                strQuery = strQuery & " (c.Dueinstalment-c.paidinstalment) as ODInst,  "
                strQuery = strQuery & " add_months(c.Firstinstdate,((c.paidinstalment * c.InstFrequency)/ 30 )) as DueDate,   "
                strQuery = strQuery & " (select min(intApplyDate) from interestMaster where acno=b.acno  "
                strQuery = strQuery & " and NetAmount>0) as IntRecTDt,ac.Customernumber,  "
                strQuery = strQuery & " nvl(d.status,0) as ABNStatus,Case when d.status=1 then d.Auto end as Auto, d.classification as ABNRemark, "
                strQuery = strQuery & " npadate as effectivedate  "
                strQuery = strQuery & " from accounttype a,accountmaster b,loandetails c ,inpaparameter d, Accounts ac  "
                ' A null npacode joins to inpaparameter code 1, and only parameter rows with
                ' status 1 are kept.
                strQuery = strQuery & " Where ac.acno = b.acno and a.code = ac.AcType and d.code = nvl(npacode,1) And b.acno = c.acno  "
                strQuery = strQuery & " and nvl(ac.status,0)<>9 and nvl(d.status,0)=1 "

            End If


            ' Option 1 filters by account number alone. Any other value also requires the
            ' account's customer to be a basetype 6 customer whose code is in the mSociety list.
            If mAcSocOpt = 1 Then

                strQuery = strQuery & " and b.acno between " & CStr(mFromAcno) & " and " & CStr(mToAcno)
            Else
                ' mSociety is turned into a quoted or numeric IN list by BuildSqlInList, and the
                ' account range applies here as well.
                strQuery = strQuery & "and Ac.customernumber in (select code from customer where code=Ac.customerNumber and basetype=6 and code in (" & BuildSqlInList(mSociety) & ")) and b.acno between " & mFromAcno & " and " & mToAcno

            End If


            ' All three conditions must hold together: an unpaid total above zero, at least one
            ' overdue instalment, and a negative clear balance. An account that has paid every
            ' instalment is left out even if charges remain.
            strQuery = strQuery & " and ((c.dueprinciple+c.dueinterest+c.dueCharges)-(c.Recprinciple+c.Recinterest+c.RecCharges))>0  " & _
                " and (c.Dueinstalment-c.paidinstalment)>0 and b.clearbalance<0 order by a.code,b.acno"

            rsTemp = OpenDataTable(strQuery, "", True)
            If rsTemp.Rows.Count <= 0 Then
                DCBStatementOfOverDueReport = Nothing : Exit Function
            End If
            If clsReport.GetReport(11038, EnumClass.RptFileTypeEnum.RPT_RDLC, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement of OverDue As on " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                ' Option 1 is labelled type wise; every other value is labelled society wise.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(mAcSocOpt = 1, "A/c Type Wise Register", "Society Wise Register")
                DCBStatementOfOverDueReport = clsReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBStatementOfOverDueReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces the summary form of the overdue statement for layout 11039. Rows are grouped by
    ''' account type when mAcSocOpt is 1, and by the purpose stored in AccountCodes otherwise. Each
    ''' group gives the account count, the summed clear balance of overdue accounts, an
    ''' OverDueAmount chosen by mOdSel, and OSBal.
    ''' </summary>
    Public Function DCBStatementOfOverDueSummaryReport(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mSociety As String, ByVal mAcSocOpt As Integer, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mOdSel As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsReport As New clsCallReport
        Dim rsTemp As New DataTable
        Dim strQuery As String

        Try

            If mAcSocOpt = 1 Then

                ' AcCount and OverdueOS cover only accounts that pass the overdue filters below.
                ' OSBal (see the subquery) covers every non-closed debit account of the same type.
                strQuery = "Select Count (A.AcNo) as AcCount, " & _
                    " Sum(A.ClearBalance) as OverdueOS, " & _
                    " Ac.AcType,P.AccountName as TypeName,  "

                ' Options 3 and 1 negate the summed loandetails amounts, as in the detail report.
                If mOdSel = 3 Then

                    strQuery = strQuery & "-Sum((L.DuePrinciple + L.DueInterest + L.DueCharges) - " & _
                        "(L.RecPrinciple + L.RecInterest + L.RecCharges)) as OverDueAmount, "

                ElseIf mOdSel = 1 Then

                    strQuery = strQuery & " -sum(l.dueprinciple-l.Recprinciple) as OverDueAmount,"

                ElseIf mOdSel = 2 Then

                    ' Option 2 adds interestind7 and penalInterestInd7 from AccountMaster, so
                    ' penal interest counts here, unlike in the detail report's interest option.
                    strQuery = strQuery & " Sum(a.interestind7+a.penalInterestInd7 ) as OverDueAmount, "

                End If

                ' A correlated subquery sums ClearBalance for all accounts of the group's AcType
                ' with status other than 9 and a negative balance, so each group shows overdue
                ' balances next to the type's full debit balance.
                strQuery = strQuery & " (select Sum(ClearBalance) from accountmaster am, Accounts a where " & _
                    "am.acno = a.acno  and AcType =Ac.AcType and " & GetIsNullForSQL() & "(status,0) <> 9 and Clearbalance < 0 ) as OSBal From AccountMaster A, " & _
                    " AccountType P,LoanDetails L  , Accounts ac Where A.Acno = ac.acno " & _
                    "and a.acno = l.acno And  " & _
                    GetIsNullForSQL() & "(ac.Status,0) <> 9" & _
                    " And Ac.AcType = P.Code  and  (L.DueInstalment - L.PaidInstalment ) > 0 " & _
                    " and  A.ClearBalance < 0 and (L.DuePrinciple + L.DueInterest + L.DueCharges) - " & _
                    "(L.RecPrinciple +  L.RecInterest + L.RecCharges)>0 and a.acno between " & CStr(mFromAcno) & " and " & CStr(mToAcno) & _
                    " group by Ac.AcType,P.AccountName "
            Else

                ' The purpose branch joins AccountCodes for the purpose and Purpose for its
                ' description. It filters on acc.purpose values from mSociety and applies no
                ' account-number range.
                strQuery = "Select  Count (A.AcNo) as AcCount, " & _
                    " Sum(A.ClearBalance) as OverdueOS, " & _
                    " Acc.Purpose,P.Descr as TypeName, "

                If mOdSel = 3 Then
                    strQuery = strQuery & "-Sum((L.DuePrinciple + L.DueInterest + L.DueCharges) - " & _
                        "(L.RecPrinciple + L.RecInterest + L.RecCharges)) as OverDueAmount, "

                ElseIf mOdSel = 1 Then
                    ' Options 1 and 2 here use the alias=expression form instead of AS.
                    strQuery = strQuery & " OverDueAmount=-sum(l.dueprinciple-l.Recprinciple),"
                ElseIf mOdSel = 2 Then
                    strQuery = strQuery & " OverDueAmount=Sum(a.interestind7+a.penalInterestInd7 ), "

                End If
                ' OSBal is again a correlated total: the clear balance of every non-closed debit
                ' account carrying the same purpose.
                strQuery = strQuery & " (select Sum(ClearBalance) from accountmaster am, Accounts a where " & _
                     "am.acno = a.acno and  Purpose =Acc.Purpose and " & GetIsNullForSQL() & "(a.status,0) <> 9 and clearbalance < 0 ) as OSBal " & _
                     "From AccountMaster A, " & _
                     " Purpose P,LoanDetails L , Accounts ac , AccountCodes acc Where ac.acno = acc.acno and A.Acno = " & _
                     " ac.acno and a.acno = l.acno And " & _
                     GetIsNullForSQL() & "(ac.Status,0) <> 9" & _
                     " And acc.Purpose = P.Code  and " & _
                     "(L.DueInstalment - " & _
                    " L.PaidInstalment ) > 0  and " & _
                     " A.ClearBalance < 0 " & _
                     " and (L.DuePrinciple + L.DueInterest + L.DueCharges) " & _
                     " - (L.RecPrinciple + L.RecInterest + L.RecCharges)>0 and acc.purpose in (" & BuildSqlInList(mSociety) & ") " & _
                     " group by Acc.Purpose, P.Descr "

            End If

            rsTemp = OpenDataTable(strQuery, "", True)
            If rsTemp.Rows.Count <= 0 Then
                DCBStatementOfOverDueSummaryReport = Nothing : Exit Function
            End If
            If clsReport.GetReport(11039, EnumClass.RptFileTypeEnum.RPT_RDLC, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
                ' The title suffix checks mAcSocOpt = 2, while the query above checks mAcSocOpt =
                ' 1.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement of OverDue Summary As on " & mWorkingDate.ToString("dd/MM/yyyy") & IIf(mAcSocOpt = 2, " (Purpose wise)", " (A/C Type wise)")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                DCBStatementOfOverDueSummaryReport = clsReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBStatementOfOverDueSummaryReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Compares two overduehistory snapshots to split principal demand and recovery for the period
    ''' into arrear and current parts. mDetailSummary picks layout 11040 (True) or 11041 (False).
    ''' When mAccess is True, an extra filter is put on the derived rows.
    ''' </summary>
    Public Function DCBDemandCollSAO(ByRef blnData As Boolean, ByVal mType As String, ByVal mFromDate As DateTime, ByVal mToDate As DateTime, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As DateTime, ByVal mDetailSummary As Boolean, ByVal mAccess As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsRep As New clsCallReport
        Dim rsRep1 As New DataTable
        Dim strSQL As String
        Dim blnRepFlag As Boolean

        Try

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                ' Snapshot a holds the rows at the latest trndate inside mFromDate to mToDate.
                ' Snapshot b holds the rows at the latest trndate before mFromDate, and the left
                ' join keeps accounts with no earlier snapshot, whose b values count as 0.
                strSQL = "Select *, ademand + cdemand as tdemand, " & _
                "arecovery = (case when trecovery <> 0 and ademand <> 0 and  " & _
                "ademand > trecovery then trecovery when trecovery <> 0 and ademand <> 0 then ademand else 0 end), " & _
                " crecovery = (case when trecovery <> 0 and ademand + cdemand <> 0 and ademand + cdemand > trecovery and trecovery > ademand " & _
                " then trecovery - ademand else 0 end) from ( Select ac.acno, ac.name, at.accountname, at.alphacode, " & _
                " poverdue = (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) , " & _
                "ademand = (case when (" & GetIsNullForSQL() & "(b.dueprinciple,0)  - " & GetIsNullForSQL() & "(b.recprinciple,0)) > 0 then (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) else  0 end ) , " & _
                " cdemand = (case when (" & GetIsNullForSQL() & "(a.dueprinciple,0) - " & GetIsNullForSQL() & "(b.dueprinciple,0)) > 0 then (" & GetIsNullForSQL() & "(a.dueprinciple,0)  - " & GetIsNullForSQL() & "(b.dueprinciple,0)) else 0 end ), " & _
                "trecovery = (" & GetIsNullForSQL() & "(a.recprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)), " & _
                " OverDue = (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & GetIsNullForSQL() & "(a.duecharges,0)) - (" & GetIsNullForSQL() & "(a.recprinciple,0)  + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & "(a.reccharges,0)), " & _
                "a.Clearbalance, actype from (" & dbHelper.GetSelectQuery("overduehistory") & "   where trndate = (Select max(trndate) from overduehistory where trndate " & _
                "between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a left outer join (" & dbHelper.GetSelectQuery("overduehistory") & "  where trndate = (Select max(trndate) from overduehistory where trndate < " & _
                "'" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, Accounts ac, Accounttype at, Accountcodes acs where ac.acno =acs.acno and  a.acno = ac.acno and at.code = ac.actype  and " & GetIsNullForSQL() & "(ac.status,0) <> 9) z "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Same columns as the SQL Server text, written with AS aliases and nvl.
                strSQL = " Select Z.*, ademand + cdemand as tdemand,  "
                strSQL = strSQL & "(case when trecovery <> 0 and ademand <> 0 and  "
                strSQL = strSQL & " ademand > trecovery then trecovery when trecovery <> 0 and ademand <> 0 then ademand else 0 end) AS arecovery,  "
                strSQL = strSQL & " (case when trecovery <> 0 and ademand + cdemand <> 0 and ademand + cdemand > trecovery and trecovery > ademand  "
                strSQL = strSQL & " then trecovery - ademand else 0 end) AS crecovery  "
                strSQL = strSQL & " from ( Select ac.acno, ac.name, at.accountname, at.alphacode,  "
                strSQL = strSQL & " ( nvl (b.dueprinciple,0) -  nvl (b.recprinciple,0))  AS poverdue,  "
                strSQL = strSQL & " (case when ( nvl (b.dueprinciple,0)  "
                strSQL = strSQL & " -  nvl (b.recprinciple,0)) > 0 then ( nvl (b.dueprinciple,0) -  nvl (b.recprinciple,0)) else  0 end ) AS ademand,  "
                strSQL = strSQL & " (case when ( nvl (a.dueprinciple,0) -  nvl (b.dueprinciple,0)) > 0 then ( nvl (a.dueprinciple,0)  "
                strSQL = strSQL & " -  nvl (b.dueprinciple,0)) else 0 end ) AS cdemand,  "
                strSQL = strSQL & " ( nvl (a.recprinciple,0) -  nvl (b.recprinciple,0)) AS trecovery,  "
                strSQL = strSQL & " ( nvl (a.dueprinciple,0) +  nvl (a.dueinterest,0) +  nvl (a.duecharges,0)) - ( nvl (a.recprinciple,0)  "
                strSQL = strSQL & " +  nvl (a.recinterest,0) +  nvl (a.reccharges,0)) AS OverDue,  "
                strSQL = strSQL & " a.Clearbalance, actype from (  "
                strSQL = strSQL & " " & (dbHelper.GetSelectQuery("overduehistory")) & ""
                strSQL = strSQL & " SELECT * from    overduehistory "
                strSQL = strSQL & " where trndate = (Select max(trndate) from overduehistory where trndate between  "
                strSQL = strSQL & " '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a left outer join (  "
                strSQL = strSQL & " " & (dbHelper.GetSelectQuery("overduehistory")) & "  "
                strSQL = strSQL & " SELECT * from    overduehistory "
                strSQL = strSQL & " where trndate = (Select max(trndate) from overduehistory where trndate <  "
                strSQL = strSQL & " '" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, Accounts ac, Accounttype at, Accountcodes acs where ac.acno =acs.acno and  "
                strSQL = strSQL & " a.acno = ac.acno and at.code = ac.actype  and  nvl (ac.status,0) <> 9) z  "

            End If

            ' Appended after the closing z alias, so the WHERE applies to the derived columns
            ' ademand and cdemand.
            If mAccess = True Then
                strSQL = strSQL & " where ademand + cdemand < 0 "
            End If

            ' The ORDER BY comes last so that it follows the optional WHERE in both dialects.
            strSQL = strSQL & " order by Acno"

            rsRep1 = OpenDataTable(strSQL, "", True)
            If rsRep1.Rows.Count <= 0 Then
                DCBDemandCollSAO = Nothing : Exit Function
            End If
            ' blnRepFlag holds the GetReport result so a single binding block serves both layouts.
            If mDetailSummary = True Then
                blnRepFlag = clsRep.GetReport(11040, EnumClass.RptFileTypeEnum.RPT_RDLC, True)
            Else
                blnRepFlag = clsRep.GetReport(11041, EnumClass.RptFileTypeEnum.RPT_RDLC, True)
            End If

            If blnRepFlag Then
                clsRep.m_Report.Database.Tables(0).SetDataSource(rsRep1)
                ' The "(Without access paid)" suffix appears only when mAccess is True.
                CType(clsRep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Demand Collection And Recovery statment with Non-Overdue From Date " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " " & IIf(mAccess = True, " (Without access paid) ", "")
                CType(clsRep.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsRep.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId + " / " + CStr(mTerminalId)
                DCBDemandCollSAO = clsRep.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DCBDemandCollSAO", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated string into an SQL IN list. Nothing gives an empty string, and blank
    ''' items are dropped. An item wrapped in single quotes is unwrapped, doubled quotes are
    ''' collapsed and then re-doubled, so quoting is never applied twice. An item that parses as a
    ''' Decimal under invariant culture is written as an unquoted number, and any other text is
    ''' quoted with its quotes doubled. Example: "12, 'A''B', x" becomes "12,'A''B','x'".
    ''' </summary>
    Private Function BuildSqlInList(ByVal values As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        If values Is Nothing Then Return ""
        For Each part As String In values.Split(","c)
            Dim item As String = part.Trim()
            Dim number As Decimal
            ' The length check makes a lone "'" fall through to the plain-text branch, where it
            ' becomes "''''".
            If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                items.Add("'" & item.Substring(1, item.Length - 2).Replace("''", "'").Replace("'", "''") & "'")
            ElseIf Decimal.TryParse(item, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, number) Then
                ' Re-emitting the parsed Decimal with invariant culture means only digits, a sign
                ' and a dot reach the SQL. For example, " 7 " becomes 7, and 1.50 keeps its scale
                ' as 1.50.
                items.Add(number.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ElseIf item.Length > 0 Then
                items.Add("'" & item.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", items.ToArray())
    End Function

End Class
