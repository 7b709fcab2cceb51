' Builds three Crystal Reports documents: period-wise deposit totals by scheme, a register of
' other-bank drafts paid for one account, and loans maturing within a date window. Each method
' loads a numbered report template through clsCallReport.GetReport and builds one SQL string from
' its arguments. It fills a DataTable with OpenDataTable, logs the SQL with AddToLog, then writes
' header text objects and binds the table to the report's first table. The ByRef Boolean is set
' True only when a bound report is returned, and an empty result returns Nothing. Any exception is
' rethrown through LANVOVEXError with the method name.
#Region "Imports"
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
#End Region

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' varRowHead is a "|"-separated list of "month^heading" pairs, and each pair becomes one
    ''' period. MakeRowHead fills arrColumnNo and arrHeading from these pairs and mvarDate. Each
    ''' arrColumnNo entry is spliced into a WHERE clause as a condition, and each arrHeading entry
    ''' becomes the row's Title. strAcTypeList is placed inside IN (...), so it must already be a
    ''' comma-separated list of scheme codes.
    ''' </summary>
    Public Function GetPreiodWiseTDAmt(ByRef blndata As Boolean, ByVal strAcTypeList As String, _
                                     ByVal dblStAcno As Long, ByVal dblEnAcNo As Long, _
                                     ByVal varRowHead As Object, ByVal mvarDate As Date, ByVal WorkingDate As Date, _
                                     ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepTitle As String = "") As ReportDocument
        Try

            Dim tmpdtTable As New DataTable

            Dim objRep As New clsCallReport
            ' Each array has upper bound 12, so it holds 13 slots indexed 0 to 12, which matches
            ' the cap on the query-building loop.
            Dim arrMonth(12), arrRowHead(12) As Object
            Dim arrHeading(12), arrColumnNo(12) As String
            Dim i As Integer, intColumnNo As Short = 0
            Dim tmpSql As String, varRowHeadcoll, varRowHeadItem As Object
            varRowHeadcoll = VB.Split(varRowHead, "|")
            ' The last split element is skipped, so the string is expected to end with "|". For
            ' example, "1^Jan|2^Feb|" splits into three items with UBound 2, and only indexes 0
            ' and 1 are parsed. Every parsed pair needs a "^", or reading index 1 throws.
            For i = 0 To UBound(varRowHeadcoll) - 1
                varRowHeadItem = VB.Split(varRowHeadcoll(i), "^")
                arrMonth(i) = varRowHeadItem(0)
                arrRowHead(i) = varRowHeadItem(1)
            Next
            ' Slots from UBound up to 12 are set to 0. Trim(0) gives "0", not "", so for these
            ' slots the blank-entry exit depends on arrColumnNo being empty.
            For i = UBound(varRowHeadcoll) To 12
                arrMonth(i) = 0
                arrRowHead(i) = 0
            Next
            MakeRowHead(mvarDate, arrMonth, arrColumnNo, arrHeading, arrRowHead)
            tmpSql = String.Empty
            ' SQL is built only when template 10220 loads. Otherwise tmpdtTable stays a new empty
            ' table, and the row-count check returns Nothing.
            If objRep.GetReport(10220, RptFileTypeEnum.Report, True) Then
                intColumnNo = 0
                Do While True
                    ' The loop emits one SELECT per period. It stops at the first blank month or
                    ' blank period condition.
                    If VB.Trim(arrMonth(intColumnNo)) = "" OrElse VB.Trim(arrColumnNo(intColumnNo)) = "" Then Exit Do
                    If intColumnNo = 0 Then
                        ' The first period opens the statement. Each SELECT sums DepositAmount and
                        ' counts rows per scheme, for account numbers in the given range. Rows
                        ' with status 9 in either DepositMaster or accounts are excluded. The
                        ' period's heading and index are written as Title and PeriodNo.
                        tmpSql = tmpSql & " Select  '" & arrHeading(intColumnNo) & "' as Title, " & intColumnNo & " as PeriodNo, " & GetIsNullForSQL() & _
                        "(sum( " & GetIsNullForSQL() & "(DepositAmount,0) ),0) as DepAmt, " & GetIsNullForSQL() & " (count(*),0) as TotRec, a.scheme " & _
                        " ,  c.AccountName from DepositMaster a,accounts b, accounttype c  Where a.Acno = b.Acno And " & _
                          " a.scheme = c.Code  and b.currencycode = c.currencycode And " & GetIsNullForSQL() & "(b.Status,0) <> 9 And " & _
                        " " & GetIsNullForSQL() & "(a.status,0) <>9  and  a.acno between " & dblStAcno & "  and " & dblEnAcNo & _
                          "   " & " and  " & arrColumnNo(intColumnNo) & "  and  " & " " & _
                           "  scheme in (" & strAcTypeList & ") group by a.scheme, c.AccountName "

                    Else
                        ' Later periods are appended with UNION ALL, so the rows of every period
                        ' are kept in one result set.
                        tmpSql = tmpSql & " Union All "
                        tmpSql = tmpSql & "Select '" & arrHeading(intColumnNo) & "' as Title, " & intColumnNo & " as PeriodNo , " & GetIsNullForSQL() & "(sum( " & _
                        GetIsNullForSQL() & "(DepositAmount,0) ),0) as DepAmt, " & " " & GetIsNullForSQL() & "(count(*),0) as TotRec, a.scheme " & _
                        " ,  c.AccountName from DepositMaster a,accounts b, accounttype c  Where a.Acno = b.Acno And " & _
                        " a.scheme = c.Code  and b.currencycode = c.currencycode And " & GetIsNullForSQL() & "(b.Status,0) <> 9 And " & _
                        " " & GetIsNullForSQL() & "(a.status,0) <>9  and  a.acno between " & dblStAcno & "  and " & dblEnAcNo & _
                        "   " & " and  " & arrColumnNo(intColumnNo) & "  and  " & " " & _
                           "  scheme in (" & strAcTypeList & ") group by a.scheme, c.AccountName "

                    End If
                    intColumnNo = intColumnNo + 1
                    ' Index 12 is the last array slot, so at most 13 SELECTs are combined.
                    If intColumnNo > 12 Then Exit Do
                Loop
                ' The combined statement is executed once, and the SQL is logged only after it
                ' runs.
                tmpdtTable = OpenDataTable(tmpSql, "", True)
                AddToLog("GetPreiodWiseTDAmt", tmpSql)
            End If
            If tmpdtTable.Rows.Count = 0 Then blndata = False : Return Nothing
            Dim txtBNKName As CrystalDecisions.CrystalReports.Engine.TextObject
            ' Header text objects are looked up by name in the first section of PageHeaderArea1. A
            ' missing name throws and is handled by the outer Catch.
            txtBNKName = objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName")
            txtBNKName.Text = gStrRepHeader
            Dim txtUserID As CrystalDecisions.CrystalReports.Engine.TextObject
            txtUserID = objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID")
            txtUserID.Text = userid & " / " & terminalid
            ' The title lookup has its own empty Catch, so a template without a "RepTitle" object
            ' still renders with no title.
            Try
                Dim txtRepTitle As CrystalDecisions.CrystalReports.Engine.TextObject
                txtRepTitle = objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle")
                txtRepTitle.Text = RepTitle
            Catch ex As Exception

            End Try

            objRep.m_Report.Database.Tables(0).SetDataSource(tmpdtTable)
            blndata = True
            Return objRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPreiodWiseTDAmt", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists demand drafts paid in the date range for the single account macno. Paid dates come
    ''' from trnremitdetails, and the bank and branch names come from the constituent tables.
    ''' </summary>
    Public Function GetOtherBankDDPaidRegister(ByRef blnData As Boolean, ByVal macno As Long, ByVal ddPaidFromDate As Date, _
                                              ByVal ddPaidToDate As Date, ByVal mbranchcode As Integer, _
                                              ByVal mworkingdate As Date, _
                                              ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim tmpQuery As String = ""
        Dim objReport As New clsCallReport

        Dim tmpDataTable, tmpDataTable1 As New DataTable
        Dim tmpString, tmpString2, tmpstring3, tmpstring4 As String
        Try


            ' The branch filter is added only outside head office. At head office tmpString stays
            ' Nothing, which concatenates as empty, so drafts from every branch are included.
            If mbranchcode <> HOBRANCHCODE Then
                tmpString = " and a.branchcode = " & mbranchcode
            End If
            If Not objReport.GetReport(10226, RptFileTypeEnum.Register, True) Then Return Nothing

            ' tmpstring3 holds the column list. tmpstring4 is the shared tail that follows the
            ' table name, starting with the alias "a", so the same text can be attached to either
            ' transaction table.
            tmpstring3 = " select a.acno,ac.name acname,a.chequedate,a.auto,a.chequenumber,g.paymentdate paiddate,a.Amount," & _
            " A.Particulars,g.Favouring,B.Name BankName,BR.Name BranchName "


            ' Transactions are matched to remittance rows on acno, Auto and trndate. Bank and
            ' branch names are outer-joined, so a draft with no matching codes still appears with
            ' null names. The paid-date bounds are formatted with SQLDATEFORMAT in usCulture and
            ' quoted.
            tmpstring4 = " a, accounts ac, trnremitdetails g left outer join constituentBank B on g.remconstituentbankcode =" & _
            " b.BankCode left outer join constituentBranch BR on B.BankCode = Br.CBCode and br.cbrcode = g.remconstituentbranchcode  Where a.acno = ac.acno" & _
            " and a.acno = g.acno and a.Auto = g.Auto and a.trndate = g.trndate  and g.paymentdate Between '" & ddPaidFromDate.ToString(SQLDATEFORMAT(False), usCulture) & _
            "' and '" & ddPaidToDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and a.status=0 and " & GetIsNullForSQL() & "(ac.status,0) <> 9 " & _
                  "and a.acno =" & macno & tmpString
            tmpstring2 = " order by a.acno,g.paymentdate "

            ' dailytransactions is read only when the range ends on the working date. Then the
            ' query is the daily part UNION the monthly part, and plain UNION drops rows
            ' duplicated across the two. Otherwise only monthlytransactions is queried.
            If ddPaidToDate = mworkingdate Then
                tmpQuery = tmpQuery & tmpstring3 & " from dailytransactions" & tmpstring4
            End If
            If tmpQuery.ToString.Trim <> "" Then
                tmpQuery = tmpQuery & " union " & tmpstring3 & " from monthlytransactions " & tmpstring4
            Else
                tmpQuery = tmpQuery & tmpstring3 & " from monthlytransactions " & tmpstring4
            End If
            tmpDataTable = OpenDataTable(tmpQuery, "", True)
            ' An empty result returns Nothing and leaves blnData unchanged.
            If tmpDataTable.Rows.Count <= 0 Then
                Return Nothing
            Else
                objReport.m_Report.Database.Tables(0).SetDataSource(tmpDataTable)
                AddToLog("GetOtherBankDDPaidRegister", tmpQuery)
            End If
            Dim txtrepTitle As TextObject
            ' These text objects are found across the whole report definition rather than in a
            ' named area. None of the lookups is guarded, so a missing object throws.
            txtrepTitle = objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle")
            txtrepTitle.Text = "Other Bank DD Paid Register"

            Dim txtbankName As TextObject
            txtbankName = objReport.m_Report.ReportDefinition.ReportObjects("txtBankName")
            txtbankName.Text = gBankName & " " & gBranchName & "  " & gBranchCity & " " & gBranchState

            Dim txtSysDate As TextObject
            txtSysDate = objReport.m_Report.ReportDefinition.ReportObjects("txtSysDate")
            ' The print date is the current time formatted with the same SQL date format.
            txtSysDate.Text = "Print Date : " & Now.ToString(SQLDATEFORMAT(False), usCulture)

            Dim txtUser As TextObject
            txtUser = objReport.m_Report.ReportDefinition.ReportObjects("txtUser")
            txtUser.Text = "User ID     : " & UserId & " / " & TerminalId

            GetOtherBankDDPaidRegister = objReport.m_Report
            blnData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOtherBankDDPaidRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Selects loans (basetype 5) in one branch whose LoanMaturityDate lies between mvarStDate and
    ''' mvarEnDate, filtered by a range of account type codes and a range of customer EmpID. Rows
    ''' are ordered by EmpID, and nextInstDate is the account's Openingdate. RepSubTitle fills the
    ''' RepTitle header object.
    ''' </summary>
    Public Function GetLoanCloseNextMonth(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, _
                                           ByVal pFAcno As Double, ByVal pTAcno As Double, _
                                           ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mProgid As Integer, _
                                           ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                            ByVal userid As String, _
                                           ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "", Optional ByVal mDtpFor As Date = #12:00:00 AM#) As ReportDocument


        Dim tmpdtTable As New DataTable
        Dim objRep As New clsCallReport
        Dim tmpSql As String
        Try

            If objRep.GetReport(10235, RptFileTypeEnum.Report, True) Then

                ' For Oracle, ROW_NUMBER picks each account's intratemaster row with the earliest
                ' startingdate. It also picks the earliest Balances row on or after the start
                ' date. Both are outer-joined, so loans without them remain. A missing rate
                ' becomes 0, and a missing balance falls back to abs(am.clearbalance); for
                ' example, a clearbalance of -5000 gives 5000.
                If DBType = DataBaseTypeEnum.Oracle Then
                    tmpSql = " Select l.LoanMaturityDate, " & GetIsNullForSQL() & _
                    "(c.EmpID,0) as EmpID,at.AccountName , at.code,at.alphacode,l.Principle, a.acno,a.Name as AcName,c.code as CustNo,c.Name,nvl(l.instalmentAmount,0)  as instalmentAmount ,   a.Openingdate as nextInstDate ," & _
                        "" & GetIsNullForSQL() & "(l.Dueinstalment,0) as Dueinstalment ,  " & GetIsNullForSQL() & "(l.PaidInstalment,0) as PaidInstalment  ,  " & GetIsNullForSQL() & "(i.rate1,0) as Rate1 ,  " & _
                    "nvl(bl.OpeningBalance,abs(am.clearbalance)) as clearbalance  from accounts a ,customer c ,accountmaster am ,accounttype at,loandetails l     left Outer Join" & _
                   " (select rate1, acno from (select nvl(rate1,0) as rate1 ,acno, row_number() over (partition by acno order by startingdate) as rn from intratemaster where  branchcode = " & mbranchcode & " ) where rn = 1 ) i on  (i.acno = l.acno) " & _
                        " Left Outer Join (Select OpeningBalance, Acno From (Select  bl.OpeningBalance ,bl.Acno, row_number() over (partition by bl.Acno order by bl.TrnDate) as rn From Balances bl    where bl.BranchCode = " & mbranchcode & " and bl.trndate >=  '" & GetDateStringForSQL(mvarStDate, False) & "' ) where rn = 1 ) bl on (l.Acno = bl.acno ) " & _
                       "where " & GetIsNullForSQL() & "(a.status,0) <> 9     and a.acno = l.acno and a.branchcode = l.branchcode and a.customernumber = c.code and am.acno = a.acno and am.branchcode = a.branchcode and at.code = a.actype   and l.branchcode = " & mbranchcode & " and a.basetype = 5 and at.code between " & pFAcType & " and " & pTAcType & "" & _
                        "  and    l.LoanMaturityDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and c.empid  between " & pFAcno & " and " & pTAcno & "" & _
                       "  order by c.empid  "

                Else
                    ' The non-Oracle branch gets the same rate and balance with TOP 1 subqueries.
                    ' It also keeps only rows where abs(clearbalance) is less than
                    ' instalmentAmount, a filter the Oracle text does not apply.
                    tmpSql = " Select l.LoanMaturityDate, " & GetIsNullForSQL() & _
                    "(c.EmpID,0) as EmpID,at.AccountName , at.code,at.alphacode,l.Principle, a.acno,a.Name as AcName,c.code as CustNo,c.Name,ISNULL(l.instalmentAmount,0)  as instalmentAmount ,   a.Openingdate as nextInstDate ," & _
                    "" & GetIsNullForSQL() & "(l.Dueinstalment,0) as Dueinstalment ,  " & GetIsNullForSQL() & "(l.PaidInstalment,0) as PaidInstalment  ,  " & GetIsNullForSQL() & "((select top 1 rate1 from intratemaster where acno = l.acno and branchcode = " & mbranchcode & "  order by startingdate ),0) as Rate1 ,  " & _
                    "isnull((Select Top 1 bl.OpeningBalance From Balances bl    where bl.BranchCode = " & mbranchcode & " And bl.Acno = a.acno and bl.trndate >=  '" & GetDateStringForSQL(mvarStDate, False) & "'  Order By TrnDate),abs(am.clearbalance)) as clearbalance  from loandetails l " & _
                    "   inner join accounts a on a.acno = l.acno and a.branchcode = l.branchcode    inner join customer c on a.customernumber = c.code   inner join accountmaster am on am.acno = a.acno and am.branchcode = a.branchcode    inner join accounttype at on at.code = a.actype   where " & GetIsNullForSQL() & "(a.status,0) <> 9     and l.branchcode = " & mbranchcode & " and a.basetype = 5 and at.code between " & pFAcType & " and " & pTAcType & "" & _
                    "  and    l.LoanMaturityDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'  and abs(clearbalance) < instalmentAmount  and c.empid  between " & pFAcno & " and " & pTAcno & "" & _
                    "  order by c.empid  "

                End If

                tmpdtTable = OpenDataTable(tmpSql, "", True)
                ' The SQL is logged under the label "GetDueInstallmentRegister", so log searches
                ' for this report must use that name.
                AddToLog("GetDueInstallmentRegister", tmpSql)
            End If
            ' An empty result sets blnData to False and returns Nothing before any header text is
            ' written.
            If tmpdtTable.Rows.Count = 0 Then blnData = False : Return Nothing
            Dim txtBNKName As CrystalDecisions.CrystalReports.Engine.TextObject
            txtBNKName = objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName")
            txtBNKName.Text = gStrRepHeader
            Dim txtUserID As CrystalDecisions.CrystalReports.Engine.TextObject
            txtUserID = objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID")
            txtUserID.Text = userid & " / " & terminalid
            Try
                Dim txtRepTitle As CrystalDecisions.CrystalReports.Engine.TextObject
                ' As in the deposit report, a template without a "RepTitle" object is tolerated,
                ' and the subtitle is simply not shown.
                txtRepTitle = objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle")
                txtRepTitle.Text = RepSubTitle
            Catch ex As Exception

            End Try

            objRep.m_Report.Database.Tables(0).SetDataSource(tmpdtTable)
            blnData = True
            Return objRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanCloseNextMonth", g_modName, True)
        End Try
    End Function


End Class
