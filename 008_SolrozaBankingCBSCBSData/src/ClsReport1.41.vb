' Builds three Crystal Reports documents: a recovery statement of loan accounts with credit or
' debit activity in a date range, a register of location and user rights flags for menu functions,
' and a list of loans whose next unpaid instalment is due on or before the working date. Each
' report method builds SQL filter fragments, loads a template through clsCallReport.GetReport,
' fills a DataTable with OpenDataTable, binds it to the main report and any subreport, and then
' sets header text and section suppression. The ByRef flag tells the caller whether rows were
' found. The four properties hold no state of their own and read and write the gbl* values
' directly.
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Global Variables"

#Region "Properties"
    ''' <summary>
    ''' Assigning to gBranchName inside Get sets the property's return value, so the getter returns
    ''' gblBranchName and the setter writes straight back to it; the three properties below work the
    ''' same way.
    ''' </summary>
    Public Property gBranchName As String
        Get
            gBranchName = gblBranchName
        End Get
        Set(value As String)
            gblBranchName = value
        End Set
    End Property

    Public Property gBranchCity As String
        Get
            gBranchCity = gblBranchCity
        End Get
        Set(value As String)
            gblBranchCity = value
        End Set
    End Property
    Public Property gBankName As String
        Get
            gBankName = gblBankName
        End Get
        Set(value As String)
            gblBankName = value
        End Set
    End Property

    Public Property gBranchState As String
        Get
            gBranchState = gblBranchState
        End Get
        Set(value As String)
            gblBranchState = value
        End Set
    End Property

#End Region

#End Region 'Global Variable

#Region "Report2"

    ''' <summary>
    ''' Returns the filled report, or Nothing when the template cannot be loaded or no loan has
    ''' activity in the period. Errors are wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GetMthlyRecovery(ByRef blndata As Boolean, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal intStAcType As Short, ByVal intEnAcType As Short, ByVal intSummary As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As String, _
                                             Optional ByVal lngStBranch As Object = Nothing, _
                                             Optional ByVal lngEnBranch As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String = ""
        Dim bRptLocal As String = ""
        Dim blnExist As Boolean
        Dim objRpt As New clsCallReport 'Report File Identifier Class

        Dim varDataTable As New DataTable
        Dim varLoanTable As New DataTable

        Dim strAcType As String = ""
        Dim strBranch As String = ""
        Dim mCriteria As String = ""
        Dim mOrderBy As String = ""

        Dim strTmpMthRec As String = ""
        Dim strTmpDayRec As String = ""
        Try


            strAcType = ""
            strBranch = ""
            mCriteria = ""

            ' Outside HOBRANCHCODE only the caller's own branch is reported, for example code 5
            ' gives " and a.branchcode = 5". For HOBRANCHCODE the optional range bounds are
            ' converted with CLng, because they arrive as Object.
            If mBranchCode <> HOBRANCHCODE Then
                strBranch = " and a.branchcode = " & mBranchCode
            Else
                strBranch = " and a.branchcode between " & CLng(lngStBranch) & " and " & CLng(lngEnBranch)

            End If

            ' Alias b is accounts in both SQL dialects below, while strBranch filters on a, which
            ' is loandetails. For types 10 to 20 this fragment is " and b.actype between 10 and
            ' 20".
            strAcType = " and b.actype between " & intStAcType & " and " & intEnAcType

            ' The template is loaded before any query runs. A missing template therefore returns
            ' Nothing without touching the database and without setting blndata.
            blnExist = objRpt.GetReport(262, RptFileTypeEnum.Crystal, True)
            If Not blnExist Then
                Return Nothing
            End If

            ' Type 1 uses T-SQL constructs (a # temp table, top 1, isnull, money, DateAdd). Type 2
            ' builds one Oracle statement without TrnClgDetails, so cleared credits there count
            ' whatever their CreditDate.
            If SqP.RDBMSType = 1 Then

                ' The # prefix makes the table session-local, so the select that reads it has to
                ' run in the same session. The timestamp suffix gives each call its own name, for
                ' example "#tmpMthRec" followed by day, hour, minute, second and hundredths.
                strTmpMthRec = "#tmpMthRec" & Now.ToString("ddhhmmssff")

                bRptLocal = ""
                ' Both halves of the UNION ALL count authorised rows with status null or 0 and
                ' type below 25 on loan base types 4 and 5, from monthly and daily transactions. A
                ' crdr below 4 counts as credit (camt) and above 3 as debit (damt). A crdr 2 row
                ' that has a TrnClgDetails match counts as credit only once CreditDate is set, so
                ' a 500 clearing credit with no CreditDate adds 0 to both columns.
                bRptLocal = "select m.acno,camt = case when m.crdr <4 and (tc.Auto is null or tc.CreditDate is not null) then m.amount else cast(0 as money) end, " & _
                            " damt = case when m.crdr >3 then m.amount else cast(0 as money) end  into " & strTmpMthRec & _
                            " From AccountType at,MonthlyTransactions m left outer join TrnClgDetails tc on   " & _
                            " m.crdr=2 and m.TrnDate=tc.TrnDate and m.Auto=tc.Auto and tc.BranchCode=m.BranchCode " & _
                            " Where m.Authorised = 1 And (m.status is null or m.status = 0)  and m.type < 25" & _
                            " and m.trndate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' " & _
                            " and m.actype=at.code and (at.basetype=4 or at.basetype=5) " & _
                            " union all " & _
                            " select m.acno,camt = case when m.crdr <4 and (tc.Auto is null or tc.CreditDate is not null) then m.amount else cast(0 as money) end, " & _
                            " damt = case when m.crdr >3 then m.amount else 0 end  From AccountType at,dailytransactions m left outer join TrnClgDetails tc on   " & _
                            " m.crdr=2 and m.TrnDate=tc.TrnDate and m.Auto=tc.Auto and tc.BranchCode=m.BranchCode " & _
                            " Where m.Authorised = 1 And (m.status is null or m.status = 0) " & _
                            " and m.type < 25 and m.trndate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' " & _
                            " and m.actype=at.code and (at.basetype=4 or at.basetype=5) "
                ' SELECT INTO creates and fills the temp table here. It must finish before strSQL
                ' runs, because the x subquery groups it by acno.
                ExecuteQuery(bRptLocal, False, 180)

                strSQL = ""
                ' Debits become PrinAmtMthly and credits InstalAmtMthly. The daily columns are
                ' fixed at 0 because both transaction tables are already merged in x. The filter
                ' on x.cramt or x.dramt in WHERE drops loans with no match, so only loans with
                ' activity appear. Closed accounts (status 9) stay in when closed on or after the
                ' start date. DueFrom adds PaidInstalment times InstFrequency days to
                ' FirstInstDate; for example, 3 paid at frequency 30 gives FirstInstDate plus 90
                ' days.
                strSQL = "select a.branchcode,d.name as BrName, b.actype,c.alphacode as AccType,c.accountname,a.acno,b.name, " & _
                  "  (select top 1 isnull(closingbalance,0) from balances where acno = a.acno  and trndate < '" & GetDateStringForSQL(varStDate, False) & "' order by trndate desc) as openBalance, " & _
                  "   (select top 1 isnull(closingbalance,0) from balances where acno = a.acno and trndate <= '" & GetDateStringForSQL(varEnDate, False) & " ' order by trndate desc) as ColsingBalance, " & _
                  " a.dueprinciple,a.dueinterest,a.duecharges,a.recprinciple," & _
                  " x.dramt as PrinAmtMthly , 0 as PrinAmtDaily, x.cramt as InstalAmtMthly, 0 as InstalAmtDaily, " & _
                  " a.recinterest, a.reccharges,  DueFrom = DateAdd(Day, ((a.PaidInstalment * a.InstFrequency)), a.FirstInstDate)," & _
                  "c.CurrencyCode  " & _
                  " from loandetails a left outer join (select acno,sum( camt) as cramt ,sum( damt) as dramt from " & strTmpMthRec & " group by acno ) x on x.acno = a.acno ," & _
                  " accounts b, accounttype c, branchmaster d  " & _
                  " Where a.acno = b.acno And b.AcType = c.Code And b.CurrencyCode = c.CurrencyCode And a.branchcode = d.Code " & _
                  " and (IsNull(b.status,0) <>9 or (b.status=9 and b.closingdate>='" & GetDateStringForSQL(varStDate, False) & "')) and (x.cramt > 0 or x.dramt > 0)  " & _
                  "" & strBranch & "" & strAcType & " order by a.acno"

            ElseIf SqP.RDBMSType = 2 Then

                ' Same columns in Oracle syntax, built as one statement without a temporary table.
                ' The account type is read from characters 5 to 7 of acno. Both balances are the
                ' last ones strictly before the start date and on or before the end date, and any account with
                ' status 9 is left out. Adding a number to a date here adds that many days.
                strSQL = "select a.branchcode,d.name as BrName, b.actype,c.alphacode as AccType,c.accountname,a.acno,b.name,   " & _
                    "z.ClosingBalance as openBalance,   " & _
                    " y.closingbalance as ColsingBalance, " & _
                    " a.dueprinciple,a.dueinterest,a.duecharges,a.recprinciple, x.dramt as PrinAmtMthly , 0 as PrinAmtDaily, x.cramt as InstalAmtMthly, 0 as InstalAmtDaily," & _
                    " a.recinterest,  a.reccharges,  ((a.PaidInstalment * a.InstFrequency) + a.FirstInstDate) as DueFrom ,c.CurrencyCode" & _
                    " from loandetails a left outer join ( select acno, sum(camt) as cramt ,  sum(damt) as dramt from " & _
                    "(select acno, case when crdr <4 then amount else 0 end as camt, case when crdr >3 then amount else 0 end as damt From MonthlyTransactions  " & _
                    "Where Authorised = 1 And nvl(status,0) = 0 and trndate >= '" & GetDateStringForSQL(varStDate, False) & "' and trndate <= '" & GetDateStringForSQL(varEnDate, False) & "' and type < 26 and substr(cast(Acno as varchar(13)),5,3) " & _
                    " in   (select code from AccountType where basetype in (4,5)) union all " & _
                    "select acno,case when crdr <4 then amount else 0 end as camt, case when crdr >3  then amount else 0  end as damt From dailytransactions Where Authorised = 1 And nvl(status,0) = 0 and trndate >= '" & GetDateStringForSQL(varStDate, False) & "' and trndate <= '" & GetDateStringForSQL(varEnDate, False) & "' and type < 26 and  substr(cast(Acno as varchar(13)),5,3) " & _
                    " in (select code from AccountType where basetype in (4,5))) a group by acno ) x on x.acno = a.acno left outer join(" & _
                    " Select Acno, ClosingBalance  From Balances b where substr(Acno,5,3)  in " & _
                    " (select code from AccountType where basetype in (4,5) and Code Between " & intStAcType & " and " & intEnAcType & ") and trndate = (Select Max(TrnDate) From Balances where Acno = b.acno and trndate < '" & GetDateStringForSQL(varStDate, False) & "')  " & _
                    " )z on z.acno = a.acno left outer join (Select Acno, ClosingBalance From Balances b where substr(Acno,5,3)  in  (select code from AccountType where basetype in (4,5) and Code Between " & intStAcType & " and " & intEnAcType & ") " & _
                    "and trndate = (Select Max(TrnDate) From Balances where Acno = b.acno and trndate <= '" & GetDateStringForSQL(varEnDate, False) & "')   )y on y.acno = a.acno, accounts b,  accounttype c, branchmaster d " & _
                    "Where a.acno = b.acno And b.AcType = c.Code And b.CurrencyCode = c.CurrencyCode And a.branchcode = d.Code And nvl(b.status, 0) <> 9 And (x.cramt > 0 Or x.dramt > 0)  " & _
            " " & strBranch & strAcType & " order by a.acno"

            End If

            ' The final SQL is logged before it runs, so the exact statement is recorded even when
            ' the query fails.
            AddToLog("GetMthlyRecovery", strSQL)

            varDataTable = OpenDataTable(strSQL, "", True)
            ' With no rows the method sets blndata False and returns Nothing, and the Finally
            ' block still closes the connection and drops the temp table.
            If varDataTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The main report and the rptMthlyRecSummary subreport read the same DataTable, so
            ' summary totals are computed from the very rows listed in detail.
            objRpt.m_Report.Database.Tables(0).SetDataSource(varDataTable)
            objRpt.m_Report.Subreports("rptMthlyRecSummary").Database.Tables(0).SetDataSource(varDataTable)

            ' Errors here are caught and ignored. A text object missing from the template leaves
            ' its default text, and the report is still returned.
            Try

                CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                ' For types 10 to 20 the title reads "Monthly Recovery Statement For Loan : 10 To
                ' 20, Date : " followed by both period dates and the working date in dd/MM/yyyy.
                CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Monthly Recovery Statement For Loan : " & intStAcType & " To " & intEnAcType & ", Date : " & varStDate.ToString("dd/MM/yyyy") & " To " & varEnDate.ToString("dd/MM/yyyy") & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")

                CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId

                ' The footer uses the machine clock for both date and time, whereas
                ' GetYearlyLoanOD prints mWorkingDate as the system date.
                CType(objRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")

            Catch ex As Exception
            End Try

            ' Suppression has its own Try block. If a named area, section or subreport is missing,
            ' the remaining assignments in this block are skipped but the bound report is still
            ' returned.
            Try
                ' A single branch hides section 0 of the branch group header and footer in both
                ' the main report and the subreport. For HOBRANCHCODE, section 1 of those areas is
                ' shown, and section 0 is settled by the summary block below.
                If mBranchCode <> HOBRANCHCODE Then
                    objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                    objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True

                    objRpt.m_Report.Subreports("rptMthlyRecSummary").ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                    objRpt.m_Report.Subreports("rptMthlyRecSummary").ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                Else
                    objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                    objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(1).SectionFormat.EnableSuppress = False

                    objRpt.m_Report.Subreports("rptMthlyRecSummary").ReportDefinition.Areas("GroupHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                    objRpt.m_Report.Subreports("rptMthlyRecSummary").ReportDefinition.Areas("GroupFooterArea1").Sections(1).SectionFormat.EnableSuppress = False
                End If

                ' Runs after the branch block, so in detail mode it switches section 0 of
                ' GroupHeaderArea1 and GroupFooterArea1 back on only for head office. In
                ' summary mode the main report's page header, groups, detail and report footer are
                ' hidden. The summary subreport's sections are not touched.
                If intSummary = 1 Then
                    objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True

                    objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                    objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea3").Sections(0).SectionFormat.EnableSuppress = True
                    objRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True

                    objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea3").Sections(0).SectionFormat.EnableSuppress = True
                    objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                    objRpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True

                Else
                    objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False

                    objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = (mBranchCode <> HOBRANCHCODE)
                    objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea3").Sections(0).SectionFormat.EnableSuppress = False
                    objRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False

                    objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea3").Sections(0).SectionFormat.EnableSuppress = False
                    objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = (mBranchCode <> HOBRANCHCODE)
                    objRpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                End If

            Catch ex As Exception
            End Try

            ' blndata becomes True only after the data is bound and formatting is attempted, so a
            ' True flag always comes with a non-Nothing report.
            blndata = True
            GetMthlyRecovery = objRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMthlyRecovery", g_modName, True)
        Finally

            ' Finally runs on every exit, including the early Nothing returns and rethrown errors,
            ' so the connection is closed and the temporary recovery table does not outlive the
            ' call.
            cnClose()
            DropTableExist(strTmpMthRec, True)

        End Try
        Exit Function

    End Function

#End Region 'Monthly Loan Recovery Statement 

#Region "Report264"

    ''' <summary>
    ''' Lists menu functions with one Yes/blank column per location right and per user right. The
    ''' query runs before the template is loaded, so an empty menu table returns without loading
    ''' template 9059.
    ''' </summary>
    Public Function GetPwdRequestRegister(ByRef blndata As Boolean, ByVal gBankName1 As String, ByVal gBranchName1 As String, ByVal gBranchCity1 As String, ByVal gBranchState1 As String, ByVal UserId As String, ByVal terminalid As Integer, ByVal workingdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objRpt As New clsCallReport 'Report File Identifier Class

        Dim strSQL As String = ""
        Dim varRFRow As DataRow
        Dim varRTFRow As DataRow
        Dim varRFTable As DataTable
        Dim varRTFTable As DataTable

        Dim Locationrights2 As String
        Dim Userrights2 As String
        Dim i As Integer
        Dim Str1 As String
        Dim Str2 As String = ""
        Try
            ' The widths match the truncation below: U1 to U10 take at most 10 user-right
            ' characters and L1 to L9 at most 9 location-right characters. Any index the loops
            ' produce therefore names an existing column.
            varRTFTable = New DataTable
            varRTFTable.Columns.Add("code", GetType(Integer))
            varRTFTable.Columns.Add("functionname", GetType(String))
            varRTFTable.Columns.Add("functionoption", GetType(String))
            varRTFTable.Columns.Add("U1", GetType(String))
            varRTFTable.Columns.Add("U2", GetType(String))
            varRTFTable.Columns.Add("U3", GetType(String))
            varRTFTable.Columns.Add("U4", GetType(String))
            varRTFTable.Columns.Add("U5", GetType(String))
            varRTFTable.Columns.Add("U6", GetType(String))
            varRTFTable.Columns.Add("U7", GetType(String))
            varRTFTable.Columns.Add("U8", GetType(String))
            varRTFTable.Columns.Add("U9", GetType(String))
            varRTFTable.Columns.Add("U10", GetType(String))
            varRTFTable.Columns.Add("L1", GetType(String))
            varRTFTable.Columns.Add("L2", GetType(String))
            varRTFTable.Columns.Add("L3", GetType(String))
            varRTFTable.Columns.Add("L4", GetType(String))
            varRTFTable.Columns.Add("L5", GetType(String))
            varRTFTable.Columns.Add("L6", GetType(String))
            varRTFTable.Columns.Add("L7", GetType(String))
            varRTFTable.Columns.Add("L8", GetType(String))
            varRTFTable.Columns.Add("L9", GetType(String))


            ' The derived table main holds only entries with a nonzero parentcode. Joining sub to
            ' it therefore keeps functions whose parent is itself a child entry; top-level entries
            ' and their direct children are not listed. functionoption is the item's own name and
            ' functionname is its parent's name.
            strSQL = "select sub.code,sub.functionname as functionoption,main.code,main.functionname,sub.locationrights,sub.userrights from menulist_Net sub," & _
              "(select * from menulist_Net where parentcode <> 0) main where sub.parentcode= main.code order by sub.code"

            varRFTable = OpenDataTable(strSQL, "", True)
            AddToLog("GetPwdRequestRegister", strSQL)

            If varRFTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else

                ' A missing template sets blndata False explicitly here, unlike the other two
                ' methods, which return Nothing without touching the flag.
                If objRpt.GetReport(9059, RptFileTypeEnum.Crystal, True) Then

                    For Each varRFRow In varRFTable.Rows
                        varRTFRow = varRTFTable.NewRow
                        ' Fill Locationrights and Userrights
                        Locationrights2 = Left(varRFRow("locationrights"), 9)
                        ' Left caps the strings at 9 and 10 characters. A shorter rights string
                        ' fills fewer columns, and the remaining L or U columns stay unset in the
                        ' row.
                        Userrights2 = Left(varRFRow("userrights"), 10)

                        varRTFRow("functionname") = varRFRow("functionname")
                        varRTFRow("functionoption") = varRFRow("functionoption")

                        ' Character i of the location rights maps to column "L" & i, and only a
                        ' digit 1 gives "Yes". For example, "101" sets L1 Yes, L2 blank and L3
                        ' Yes, leaving L4 to L9 unset. The i = 1 branch yields the same as Mid at
                        ' position 1.
                        For i = 1 To Len(Locationrights2)
                            If i = 1 Then
                                Str1 = Left(Locationrights2, 1)
                                varRTFRow("L1") = IIf(Val(Str1) = 1, "Yes", "")
                            Else
                                Str1 = Mid(Locationrights2, i, 1)
                                varRTFRow("L" & i) = IIf(Val(Str1) = 1, "Yes", "")

                            End If
                        Next
                        ' Same mapping for user rights into U1 to U10; any character whose Val is
                        ' not 1, including a letter, gives a blank.
                        For i = 1 To Len(Userrights2)
                            If i = 1 Then
                                Str2 = Left(Userrights2, 1)
                                varRTFRow("U1") = IIf(Val(Str2) = 1, "Yes", "")
                            Else
                                Str2 = Mid(Userrights2, i, 1)
                                varRTFRow("U" & i) = IIf(Val(Str2) = 1, "Yes", "")

                            End If
                        Next
                        varRTFTable.Rows.Add(varRTFRow)

                    Next

                    ' Binding happens after every row is built, so the report sees the complete
                    ' converted table rather than the raw menu query.
                    objRpt.m_Report.Database.Tables(0).SetDataSource(varRTFTable)

                    ' Header assignments are wrapped so a missing Text1, Text28 or Text26 object
                    ' leaves the report usable.
                    Try

                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("Text1"), TextObject).Text = gStrRepHeader

                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("Text28"), TextObject).Text = "User Id : " & UserId & " / " & terminalid

                        ' The working date is concatenated with VB's default Date-to-String
                        ' conversion rather than the dd/MM/yyyy format used elsewhere, so its
                        ' layout follows the current culture.
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("Text26"), TextObject).Text = "User Access Maintenence Register As On Date: " & workingdate

                    Catch ex As Exception

                    End Try
                    blndata = True
                    Return objRpt.m_Report
                Else
                    blndata = False
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPwdRequestRegister", g_modName, True)

        End Try
        Exit Function

    End Function

#End Region  'Password request register

#Region "Report74"

    ''' <summary>
    ''' Reports loans whose next unpaid instalment is already due by mWorkingDate. The five year
    ''' values go to formula fields Y1 to Y5 in both the main report and the rptLoanYearSummary
    ''' subreport, with 0 when not passed.
    ''' </summary>
    Public Function GetYearlyLoanOD(ByRef blnData As Boolean, ByVal intStAcType As Short, ByVal intEnAcType As Short, ByVal intSummary As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, _
                            Optional ByVal intYear1 As Short = 0, _
                            Optional ByVal intYear2 As Short = 0, _
                            Optional ByVal intYear3 As Short = 0, _
                            Optional ByVal intYear4 As Short = 0, _
                            Optional ByVal intYear5 As Short = 0, _
                            Optional ByVal lngStBranch As Object = Nothing, _
                            Optional ByVal lngEnBranch As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL As String
        Dim bRptLocal As String = ""

        Dim blnExist As Boolean

        Dim objRpt As New clsCallReport            'Report File Identifier Class
        Dim varDataTable As New DataTable
        Dim varLoanTable As New DataTable

        Dim strBranch As String
        Dim strAcType As String
        Dim mCriteria As String

        strBranch = ""
        strAcType = ""
        mCriteria = ""

        Try

            strBranch = ""
            ' Here the branch filter uses alias c (loandetails) and the type filter uses alias a
            ' (accounts), matching the aliases in strSQL below.
            If mBranchCode <> HOBRANCHCODE Then
                strBranch = " and c.branchcode = " & mBranchCode
            Else
                strBranch = " and c.branchcode between " & CLng(lngStBranch) & " and " & CLng(lngEnBranch)
            End If

            strAcType = " and a.actype between " & intStAcType & " and " & intEnAcType

            ' Template 263 is loaded before the query, so a missing template returns Nothing with
            ' blnData left as the caller set it.
            blnExist = objRpt.GetReport(263, RptFileTypeEnum.Crystal, True)
            If Not blnExist Then
                Return Nothing
            End If

            ' Schedule row SerialNo = PaidInstalment + 1 is the first unpaid instalment; for
            ' example, 4 paid selects SerialNo 5. The loan is listed only when that date is on or
            ' before the working date. GetIsNullForSQL supplies the dialect's null function, so
            ' one string serves both databases. WrDate repeats the working date as a constant
            ' column for the report's own calculations.
            strSQL = " select a.branchcode,d.name as BrName, a.acno,a.name,b.code as AcCode,b.alphacode,b.accountname, " & _
                     " c.dueprinciple,c.duecharges,c.dueinterest, " & _
                     " c.recprinciple,c.reccharges,c.recinterest, " & _
                     " '" & GetDateStringForSQL(mWorkingDate, False) & "' as WrDate, " & _
                     " c.PaidInstalment , c.InstFrequency, c.FirstInstDate, e.instalmentdate as DueDate " & _
                     " from accounts a,accounttype b,loandetails c,branchmaster d, loanrepaymentsschedule e " & _
                     " Where a.AcType = b.Code And a.CurrencyCode = b.CurrencyCode And a.acno = c.acno And a.branchcode = d.Code " & _
                     " And (c.PaidInstalment + 1) = e.SerialNo and c.acno = e.acno " & _
                       " and e.instalmentdate <= '" & GetDateStringForSQL(mWorkingDate, False) & "'  and " & GetIsNullForSQL() & "(a.status,0)<>9 " & strAcType & "" & strBranch & " order by a.acno"

            AddToLog("GetYearlyLoanOD", strSQL)

            varDataTable = OpenDataTable(strSQL, "", True)
            ' No overdue loans means blnData False and Nothing; no temp table or connection
            ' cleanup is done in this method.
            If varDataTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            objRpt.m_Report.Database.Tables(0).SetDataSource(varDataTable)
            ' The subreport shares the DataTable so its yearly summary is built from the same rows
            ' as the detail.
            objRpt.m_Report.Subreports("rptLoanYearSummary").Database.Tables(0).SetDataSource(varDataTable)

            ' Unlike the monthly report, these assignments are not wrapped, so a text object
            ' missing from the template fails the whole call through LANVOVEXError.
            CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

            CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Yearwise Statement as on " & mWorkingDate.ToString("dd/MM/yyyy")

            CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId

            CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time " & Now.ToString("HH:mm")

            ' Val(CStr(...)) turns the Short into a number whose string form becomes the formula
            ' text. For example, 3 gives the formula "3", and an omitted year gives "0".
            objRpt.m_Report.DataDefinition.FormulaFields("Y1").Text = Val(CStr(intYear1))
            objRpt.m_Report.DataDefinition.FormulaFields("Y2").Text = Val(CStr(intYear2))
            objRpt.m_Report.DataDefinition.FormulaFields("Y3").Text = Val(CStr(intYear3))
            objRpt.m_Report.DataDefinition.FormulaFields("Y4").Text = Val(CStr(intYear4))
            objRpt.m_Report.DataDefinition.FormulaFields("Y5").Text = Val(CStr(intYear5))

            ' The subreport receives the same five values so its year buckets match the main
            ' report's.
            objRpt.m_Report.Subreports("rptLoanYearSummary").DataDefinition.FormulaFields("Y1").Text = Val(CStr(intYear1))
            objRpt.m_Report.Subreports("rptLoanYearSummary").DataDefinition.FormulaFields("Y2").Text = Val(CStr(intYear2))
            objRpt.m_Report.Subreports("rptLoanYearSummary").DataDefinition.FormulaFields("Y3").Text = Val(CStr(intYear3))
            objRpt.m_Report.Subreports("rptLoanYearSummary").DataDefinition.FormulaFields("Y4").Text = Val(CStr(intYear4))
            objRpt.m_Report.Subreports("rptLoanYearSummary").DataDefinition.FormulaFields("Y5").Text = Val(CStr(intYear5))


            ' Sections are addressed by section name here rather than by area and index, so these
            ' names must exist in template 263 or the call fails.
            If mBranchCode <> HOBRANCHCODE Then
                objRpt.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                objRpt.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
            Else
                objRpt.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                objRpt.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
            End If

            ' Summary mode hides the page header and Section3. Detail mode only forces the report
            ' footer visible and leaves the page header and Section3 as the template defines them.
            If intSummary = 1 Then
                objRpt.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                objRpt.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = True
            Else
                objRpt.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False
            End If

            ' The flag and return value are set only after all formula and section settings
            ' succeed, since any failure above jumps to the Catch.
            blnData = True
            GetYearlyLoanOD = objRpt.m_Report

        Catch ex As Exception
            ' LANVOVEXError receives the exception, the method name and g_modName, and its result
            ' is thrown, so callers never get a partly formatted report.
            Throw LANVOVEXError(ex, "GetYearlyLoanOD", g_modName, True)
        End Try
        Exit Function
    End Function

#End Region

End Class
