' Builds three society registers (loan purpose, loan advance purpose and period-wise fixed deposit
' classification) as Crystal Reports PDF documents. Each public method builds a SQL string from
' its dates and caller-supplied code lists, loads it through OpenDataTable, and returns Nothing
' with blnData set to False when the query yields no rows. Otherwise it asks
' clsCallReport.GetReport for a numbered report layout, binds the table to the report's first
' database table, fills the title, user/terminal and branch-header text objects, sets blnData to
' True and returns the ReportDocument. Exceptions reaching the outer Catch are wrapped by
' LANVOVEXError with the method name and g_modName and rethrown.
Imports System.Data.OracleClient
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web.UI.Page
Imports VstlCKBarcode128
Imports System.Convert
Imports System.Environment
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsSociety
    Inherits clsCommon
    ''' <summary>
    ''' Produces the loan purpose register: one row per purpose and loan type, with counts, amounts
    ''' and the earliest sanction date of limits sanctioned between mFromDate and mToDate. blnData
    ''' tells the caller whether a report was produced; mPurpose and mAcType are pasted into SQL IN
    ''' lists, so they must already be comma-separated lists in SQL syntax, with quotes where the
    ''' column is text.
    ''' </summary>
    Public Function GetDCBLoanPurposeRegister(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mPurpose As String) As ReportDocument
        Dim mStrSql As String
        Dim mDataTable As DataTable
        Dim mReport As New clsCallReport
        mDataTable = New DataTable
        Try
            ' The inner DISTINCT select pairs each open account's purpose with its loan type, then
            ' four correlated subqueries over limitaccount read only accounts whose purpose is
            ' that row's code and whose sanction date lies in the range. Status is null-coalesced
            ' to 0 before the <>9 test, so limits with no status are kept. A purpose with no
            ' matching limits gets NoOfUnit 0, NoOfMember 0 and a NULL Amount; NULL <> 0 is not
            ' true, so the outer WHERE drops that row.
            mStrSql = "Select * from ( " & _
                   "Select distinct ac.purpose as PurposeCode,b.Descr as PurposeDesc, " & _
                   " d.descr as LoanDesc,c.code,c.alphacode as LoanType, " & _
                   "NoOfUnit=(select count(NoofUnit)  from limitaccount where noofunit>0 and " & _
                   GetIsNullForSQL() & "(status,0)<>9 and acno in " & _
                   "(select acno from accountmaster  where purpose=b.code and purpose in (" & mPurpose & ")) " & _
                   "and sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                   "and '" & GetDateStringForSQL(mToDate, False) & "'), " & _
                   " Amount=(select sum(amount) from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and amount>0 " & _
                   "and acno in  (select acno from accountmaster where purpose=b.code and purpose in (" & mPurpose & ")) " & _
                   "and  sanctiondate " & _
                   "between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'), " & _
                   "SancDate=(select min(sanctiondate) from limitaccount where " & _
                   GetIsNullForSQL() & "(status,0)<>9  and acno in " & _
                   "( select acno  from accountmaster where purpose=b.code and purpose in (" & mPurpose & ")) " & _
                   "and sanctiondate between " & _
                   "'" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'), " & _
                   "NoOfMember  =(select count(NoofMember) from limitaccount where noofMember>0 " & _
                   "and " & GetIsNullForSQL() & "(status,0)<>9 and acno in " & _
                   "( select acno from accountmaster where purpose=b.code and purpose in (" & mPurpose & "))" & _
                   " and  sanctiondate between  '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                   "and '" & GetDateStringForSQL(mToDate, False) & "') " & _
                   " from accounts a,purpose b,actypemap c,loantypeHeader d , accountcodes ac " & _
                   "Where a.acno = ac.acno and " & GetIsNullForSQL() & "(a.Status,0) <> 9  " & _
                   "And ac.Purpose = b.code And a.AcType = c.code And c.mapcode = d.code " & _
                   "and ac.purpose in (" & mPurpose & ") and  c.alphacode in " & _
                   "(" & mAcType & "))" & _
                  " a where (NoofUnit <> 0 Or Amount <> 0 Or NoofMember <> 0) "
            ' The third argument passed as True and the empty second argument are handed to
            ' OpenDataTable unchanged; the table it returns is the one bound to the report.
            mDataTable = OpenDataTable(mStrSql, "", True)
            ' An empty result stops here, before any report layout is loaded, so the caller sees
            ' Nothing and blnData False.
            If mDataTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            Try
                ' The report is loaded only when GetReport returns True; the title, user and
                ' branch fields are set after the data source so they are present on the document
                ' the caller receives.
                If mReport.GetReport(11019, RptFileTypeEnum.RPTTYPE_PDF, True) = True Then
                    mReport.m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    ' Dates are written as dd/MM/yyyy, so a range from 1 April to 31 March gives
                    ' "Loan Purpose Register :- 01/04/yyyy To 31/03/yyyy M.S. 4(2)".
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Loan Purpose Register :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " M.S. 4(2)"
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                    blnData = True
                    Return mReport.m_Report
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Wrapping keeps the method name and module name with the original exception for the
            ' caller.
            Throw LANVOVEXError(ex, "GetDCBLoanPurposeRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces the loan advance purpose register from two overduehistory snapshots: a, the latest
    ''' one dated inside mFromDate..mToDate, and b, the latest one dated before mFromDate. The
    ''' columns of the query depend on DBType, and each branch gives the same columns with
    ''' dialect-specific syntax.
    ''' </summary>
    Public Function GetDCBLoanAdvancePurposeRegister(ByRef blnData As Boolean, ByVal mFromAcNo As Double, ByVal mToAcNo As Double, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String) As ReportDocument
        Dim mStrSql As String
        Dim mDataTable As DataTable
        Dim mDataTableArrear As New DataTable
        Dim mDataTableOverdue As New DataTable
        Dim mReport As New clsCallReport
        mDataTable = New DataTable
        Dim objds As New dLoanDetails
        Try
            ' The SQL Server text uses "name = expression" aliases, TOP 1 and DATEADD, while the
            ' Oracle branch uses AS aliases, ROWNUM = 1, NVL and ADD_MONTHS for the same values.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' limit is dues in snapshot a minus dues in snapshot b, Recover is recoveries in a
                ' minus those in b, and OverDue is a's dues minus a's recoveries. Because b is
                ' left-joined, an account with no earlier snapshot gets 0 for b's parts and a NULL
                ' opbal. Example: a dues 1000+200+0, b dues 700+100+0 give limit 400; a recoveries
                ' 900 and b recoveries 600 give Recover 300 and OverDue 1200-900 = 300.
                mStrSql = "Select ac.acno, ac.name, at.accountname, at.alphacode,b.clearbalance as opbal, " & _
                  "a.dueinstalment, a.instfrequency, a.numberofinst, " & _
                  " limit = (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & GetIsNullForSQL() & "(a.duecharges,0)) - " & _
                  "(" & GetIsNullForSQL() & "(b.dueprinciple,0) + " & GetIsNullForSQL() & "(b.dueinterest,0) + " & GetIsNullForSQL() & "(b.duecharges,0)), " & _
                  "  Recover = (" & GetIsNullForSQL() & "(a.recprinciple,0) + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & "(a.reccharges,0)) - " & _
                  "(" & GetIsNullForSQL() & "(b.recprinciple,0) + " & GetIsNullForSQL() & "(b.recinterest,0) + " & GetIsNullForSQL() & "(b.reccharges,0)), " & _
                  " OverDue = (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & GetIsNullForSQL() & "(a.duecharges,0)) - " & _
                  "(" & GetIsNullForSQL() & "(a.recprinciple,0) + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & "(a.reccharges,0)), " & _
                  " a.Clearbalance, actype ,acc.purpose as pcode," & _
                  " (Select top 1 descr from purpose where code = acc.purpose) as pnature, " & _
                  " DueFrom=dateadd(Month,(cast(" & GetIsNullForSQL() & "(a.paidinstalment,0) as float) * " & GetIsNullForSQL() & "(a.InstFrequency,0)/ 30 ),a.firstinstdate), " & _
                  " OverDrawnDp=case when ac.basetype=5 then case when (a.duePrinciple+a.dueInterest+a.DueCharges)-(a.RecPrinciple+a.RecInterest+a.RecCharges)>0 then  ((a.duePrinciple+a.dueInterest+a.DueCharges)-(a.RecPrinciple+a.RecInterest+a.RecCharges)) else 0 end " & _
                  "WHEN ((SELECT SUM(drawingpower) FROM LimitAccount  WHERE Acno=A.Acno  " & _
                   " and at.code in (" & mAcType & ") " & _
                   " and (RenewalDate >'" & GetDateStringForSQL(mToDate, False) & "'))-ABS(a.clearbalance+a.pendingclg)) <0 " & _
                  " and (a.clearBalance+a.pendingclg) < 0 " & _
                  " THEN  Abs(((SELECT SUM(drawingpower) FROM Limitaccount WHERE Acno=A.Acno and (RenewalDate <'" & GetDateStringForSQL(mToDate, False) & "'))" & _
                  " - Abs(a.clearBalance+a.pendingclg))) when  " & _
                  " ((SELECT SUM(drawingpower) FROM Limitaccount WHERE Acno=A.Acno " & _
                   " and at.code in (" & mAcType & ")" & _
                  " and (RenewalDate <'" & GetDateStringForSQL(mFromDate, False) & "'))- " & _
                  " ABS(a.clearBalance+a.pendingclg)) < 0 " & _
                  " and (a.clearBalance+a.pendingclg) < 0 " & _
                  " then Abs(((SELECT SUM(drawingpower) FROM Limitaccount " & _
                   " WHERE Acno=A.Acno " & _
                   " and  (RenewalDate <'" & GetDateStringForSQL(mFromDate, False) & "'))-ABS(a.clearBalance+a.pendingclg ))) " & _
                  "else 0 END " & _
                  "from (" & dbHelper.GetSelectQuery("overduehistory") & _
                  " where trndate = " & _
                  " (Select max(trndate) from overduehistory where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a " & _
                  " left outer join (" & dbHelper.GetSelectQuery("overduehistory") & " where trndate = (Select max(trndate) from overduehistory where trndate < '" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, " & _
                  " Accounts ac, Accounttype at, Accountcodes acc where a.acno = ac.acno And at.code = ac.actype And ac.acno = acc.acno "
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                ' DueFrom moves firstinstdate forward by paidinstalment times InstFrequency
                ' divided by 30, in months; 4 paid instalments at frequency 90 give 4*90/30 = 12
                ' months. For base type 5 OverDrawnDp is the positive overdue or 0. For other
                ' accounts it is nonzero only when the account's balance plus pending clearing is
                ' negative and exceeds the summed drawing power of limits selected by renewal
                ' date; balance -50000 against drawing power 40000 gives Abs(40000-50000) = 10000.
                mStrSql = " Select ac.acno, ac.name, at.accountname, at.alphacode,b.clearbalance as opbal, " & _
                 "a.dueinstalment, a.instfrequency, a.numberofinst,  " & _
                 "   (NVL(a.dueprinciple,0) + NVL(a.dueinterest,0) + NVL(a.duecharges,0)) - (NVL(b.dueprinciple,0) + NVL(b.dueinterest,0) + NVL(b.duecharges,0)) AS limit,   " & _
                 "  (NVL(a.recprinciple,0) + NVL(a.recinterest,0) + NVL(a.reccharges,0)) - (NVL(b.recprinciple,0) + NVL(b.recinterest,0) + NVL(b.reccharges,0)) AS Recover,    " & _
                 "  (NVL(a.dueprinciple,0) + NVL(a.dueinterest,0) + NVL(a.duecharges,0)) - (NVL(a.recprinciple,0) + NVL(a.recinterest,0) + NVL(a.reccharges,0)) AS OverDue,  " & _
                 " a.Clearbalance, actype ,acc.purpose as pcode," & _
                 " (Select descr from purpose where code = acc.purpose AND ROWNUM = 1) as pnature, " & _
                 "  add_months(a.firstinstdate,(cast(NVL(a.paidinstalment,0) as float) * NVL(a.InstFrequency,0)/ 30 )) AS DueFrom,  " & _
                 " case when ac.basetype=5 then case when (a.duePrinciple+a.dueInterest+a.DueCharges)-(a.RecPrinciple+a.RecInterest+a.RecCharges)>0 then  " & _
                 " ((a.duePrinciple+a.dueInterest+a.DueCharges)-(a.RecPrinciple+a.RecInterest+a.RecCharges)) else 0 end " & _
                  "WHEN ((SELECT SUM(drawingpower)  " & _
                  " FROM LimitAccount  WHERE Acno=A.Acno   " & _
                   " and at.code in (" & mAcType & ") " & _
                  " and (RenewalDate >'" & GetDateStringForSQL(mToDate, False) & "'))-ABS(a.clearbalance+a.pendingclg)) <0 " & _
                  " and (a.clearBalance+a.pendingclg) < 0  THEN  " & _
                  " Abs(((SELECT SUM(drawingpower) FROM Limitaccount WHERE Acno=A.Acno and (RenewalDate <'" & GetDateStringForSQL(mToDate, False) & "')) " & _
                  "- Abs(a.clearBalance+a.pendingclg))) when   " & _
                  " ((SELECT SUM(drawingpower) FROM Limitaccount WHERE Acno=A.Acno   " & _
                   " and at.code in (" & mAcType & ")  " & _
                  " and (RenewalDate <'" & GetDateStringForSQL(mFromDate, False) & "'))-  " & _
                  " ABS(a.clearBalance+a.pendingclg)) < 0 " & _
                  " and (a.clearBalance+a.pendingclg) < 0 " & _
                  " then Abs(((SELECT SUM(drawingpower) FROM Limitaccount " & _
                  " WHERE Acno=A.Acno  and  " & _
                  " (RenewalDate <'" & GetDateStringForSQL(mFromDate, False) & "'))-ABS(a.clearBalance+a.pendingclg )))" & _
                  " else 0 END AS OverDrawnDp  " & _
                  " from (  " & _
                  " " & dbHelper.GetSelectQuery("overduehistory") & " " & _
                  " where trndate =  " & _
                  " (Select max(trndate) from overduehistory where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "') " & _
                  " ) a  " & _
                  " left outer join (  " & _
                  " " & dbHelper.GetSelectQuery("overduehistory") & " where trndate = (Select max(trndate)  " & _
                  "  from overduehistory where trndate < '" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno,  " & _
                  " Accounts ac, Accounttype at, Accountcodes acc  " & _
                  " where a.acno = ac.acno And at.code = ac.actype And ac.acno = acc.acno "

            End If

            ' The same empty-result rule as the purpose register applies: no rows means Nothing
            ' and blnData False.
            mDataTable = OpenDataTable(mStrSql, "", True)
            If mDataTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            Try
                ' Uses layout 11018 with the same title text, user/terminal line and branch header
                ' as the purpose register.
                If mReport.GetReport(11018, RptFileTypeEnum.RPTTYPE_PDF, True) = True Then
                    mReport.m_Report.Database.Tables(0).SetDataSource(mDataTable)
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Loan Purpose Register :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " M.S. 4(2)"
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                    blnData = True
                    Return mReport.m_Report
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Errors from either SQL branch or from loading the data are reported under this
            ' method's name.
            Throw LANVOVEXError(ex, "GetDCBLoanAdvancePurposeRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Produces the period-wise fixed deposit classification for open deposits of the account types
    ''' in mAcType, as on mForDate. mSlab holds month boundaries read at indexes 1 to 5, so the
    ''' array must have at least six elements; mSummary only changes the title text.
    ''' </summary>
    Public Function GetDCBPeriodWiseClassificationRegister(ByRef blnData As Boolean, ByVal mForDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mSummary As Boolean, ByVal mSlab() As Integer) As ReportDocument
        Dim mStrSql As String
        Dim mDataTable As DataTable
        Dim mReport As New clsCallReport
        mDataTable = New DataTable
        Try
            ' WrDate carries mForDate as a text literal on every row, giving the report the as-on
            ' date next to each deposit's maturity date. Only deposits whose maturityAmount is not
            ' 0 and whose status is not 9 are listed, ordered by account number.
            mStrSql = "select a.acno as acno,ac.name as PName,b.code as AcCode,b.alphacode,b.accountname," & _
                         "  a.maturitydate,a.depositAmount as maturityAmount,'" & GetDateStringForSQL(mForDate, False) & "' as WrDate" & _
                         ",a.DepositAmount  " & _
                       "from accounts ac, depositmaster a,accounttype b " & _
                       " Where ac.acno = a.acno and ac.actype = b.code  and " & _
                       GetIsNullForSQL() & "(ac.status,0)<>9  and b.alphacode in (" & mAcType & ") and a.maturityAmount<>0 " & _
                       " order by a.acno"
            ' With no matching deposits the method returns before any slab values are read.
            mDataTable = OpenDataTable(mStrSql, "", True)
            If mDataTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' This method has no inner Try, so a failure while setting report fields, including a
            ' short mSlab array, goes to the outer Catch and is rethrown.
            If mReport.GetReport(11020, RptFileTypeEnum.RPTTYPE_PDF, True) = True Then
                mReport.m_Report.Database.Tables(0).SetDataSource(mDataTable)
                ' The two titles differ only in the "(Summary)" marker.
                If mSummary = True Then
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Period-wise classification of Fixed Deposits (Summary) as on : - " & mForDate.ToString("dd/MM/yyyy")
                Else
                    CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Period-wise classification of Fixed Deposits as on : - " & mForDate.ToString("dd/MM/yyyy")
                End If
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                ' Each formula field receives its slab in days, counting 30 days per month: mSlab
                ' values 3, 6, 12, 24, 36 at indexes 1 to 5 give f1 to f5 the texts 90, 180, 360,
                ' 720 and 1080.
                mReport.m_Report.DataDefinition.FormulaFields.Item("f1").Text = mSlab(1) * 30
                mReport.m_Report.DataDefinition.FormulaFields.Item("f2").Text = mSlab(2) * 30
                mReport.m_Report.DataDefinition.FormulaFields.Item("f3").Text = mSlab(3) * 30
                mReport.m_Report.DataDefinition.FormulaFields.Item("f4").Text = mSlab(4) * 30
                mReport.m_Report.DataDefinition.FormulaFields.Item("f5").Text = mSlab(5) * 30
                ' The six column captions follow the same boundaries: with those slabs they read
                ' "UPto 3-Month", ">3 <= 6", ">6 <= 12", ">12 <= 24", ">24 <= 36" and "Above
                ' 36-Month", so the captions and the formula fields stay in step.
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtFirst"), TextObject).Text = "UPto " & mSlab(1) & "-Month"
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtSecond"), TextObject).Text = ">" & mSlab(1) & " <= " & mSlab(2)
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtThird"), TextObject).Text = ">" & mSlab(2) & " <= " & mSlab(3)
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtFour"), TextObject).Text = ">" & mSlab(3) & " <= " & mSlab(4)
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtfive"), TextObject).Text = ">" & mSlab(4) & " <= " & mSlab(5)
                CType(mReport.m_Report.ReportDefinition.ReportObjects.Item("txtSix"), TextObject).Text = "Above " & mSlab(5) & "-Month"
                blnData = True
                Return mReport.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPeriodWiseClassificationRegister", g_modName, True)
        End Try
    End Function


End Class
