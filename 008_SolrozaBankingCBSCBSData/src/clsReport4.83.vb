' Builds two Crystal report documents for a partial report class: a loan balance register and an
' inspection or audit report in detail or summary form. Each function loads a report definition by
' number through clsCallReport.GetReport and builds a SQL string by concatenating its parameters.
' It then runs the SQL with OpenDataTable and binds the resulting table to the report's first
' database table. Next it writes bank name, user and terminal, and a title into named text objects
' in the first page header section. When no data is found, blnData is set False and Nothing is
' returned; otherwise blnData is True and the report is returned. Errors are passed through
' LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.DBUtility
Imports Solroza.Banking.CBS.Enums
Imports CBSDateTime = Solroza.Banking.CBS.Functions.DateTime
Imports VSTLEnums = Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.ErrorCodes
Imports Solroza.Banking.CBS.ReportDB
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Exception
Imports System.Globalization.CultureInfo
Imports System.String

Partial Public Class clsReport4
    Inherits clsCommon
#Region "Local Declarations"

#End Region

    'Loan Balance Register
    Public Function GetLoanBalanceForInt7(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer _
                           , ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mworkingdate As Date _
                           , ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepSubTitle As String = "" _
                           , Optional ByVal iProgId As Long = 0, Optional ByVal iForInterest As Short = 0, Optional ByVal reportOrder As Short = 0, Optional ByVal fromCustNo As Long = 0, Optional ByVal toCustNo As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Returns a register of loan accounts (basetype 5) with opening balance, credit and debit
        ' totals for the date range, built from one of two query shapes depending on DBType.
        Dim mSQL As String
        Dim dt As New DataTable
        Dim oReport As New clsCallReport
        Dim tbl As String
        Dim dv As DataView
        Dim mSQLfld As String
        ' Starts empty because only the non-Oracle branch fills it with the opening balance column
        ' expression.
        mSQLfld = ""
        Try
            ' When report 10236 cannot be loaded, no query runs and dt stays the empty table
            ' created above, so the row check further down returns Nothing with blnData False.
            If oReport.GetReport(10236, VSTLEnums.RptFileTypeEnum.Crystal, True) Then

                ' Table choice: both dates equal to the working date read DailyTransactions. Same
                ' month and year with neither date on the working date reads the month table for the
                ' start date, e.g. the 3rd to the 20th with a working date of the 25th. Any other
                ' range reads monthlytrnview.
                If mvarStDate = mworkingdate And mvarEnDate = mworkingdate Then
                    tbl = "DailyTransactions"
                ElseIf Month(mvarStDate) = Month(mvarEnDate) And Year(mvarStDate) = Year(mvarEnDate) And mvarStDate <> mworkingdate And mvarEnDate <> mworkingdate Then
                    ' Only the start date is passed here, which is enough because this branch
                    ' requires both dates to share a month and year.
                    tbl = GetTrnMonthTableName(mvarStDate, True)
                Else
                    tbl = "monthlytrnview"
                End If

                ' The Oracle query ignores iForInterest, reportOrder and the customer range,
                ' always filters by account number, and drops every status 9 account. It also
                ' requires at.borroweractype <> 0, which the other query does not check.
                If DBType = VSTLEnums.DataBaseTypeEnum.Oracle Then

                    ' In the Oracle query transactions are summed per account at its branch before
                    ' the left join, so an account appears once, with null Credit and Debit when it has
                    ' none. The opening balance is the earliest Balances row on or after the start date,
                    ' and falls back to am.clearbalance when Balances has no row on or after that date.
                    mSQL = "select c.empid,a.acno," & _
                    "a.name,a.customernumber,at.code,at.Alphacode," & _
                    "at.AccountName, t.credit, t.debit, NVL((Select bl.OpeningBalance From Balances bl where bl.BranchCode = " & mbranchcode & _
                    " And bl.Acno = a.acno and bl.trndate = (Select Min(TrnDate) From balances b2 where b2.acno = a.acno " & _
                    " and b2.trndate >= '" & GetDateStringForSQL(mvarStDate, False) & "'))  ,(am.clearbalance)) as OpBAL," & _
                    "a.branchcode,a.currencycode    from  accounts a  " & _
                    "inner join accounttype at on a.actype = at.code " & _
                    " inner join accountmaster am on  am.acno = a.acno and a.branchcode = am.branchcode " & _
                    " inner join customer c on a.customernumber = c.code " & _
                    " Left Outer join " & _
                    "(Select BranchCode, Acno, " & _
                    "sum(case when crdr <=3 then amount else 0 end) as Credit, " & _
                    "sum(case  when crdr > 3 then amount else 0 end) as Debit " & _
                    "From " & tbl & " where Authorised = 1 and NVL(status,0)  = 0 and type < 26 and trndate " & _
                    "between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'" & _
                    " And Actype between " & pFAcType & " and " & pTAcType & " Group By BranchCode, Acno) t on t.acno = a.acno and t.branchcode = a.branchcode " & _
                    " where a.basetype = 5 and at.borroweractype <> 0 " & _
                    " and NVL(a.Status,0) <> 9 and a.branchcode = " & mbranchcode & " and a.acno between " & pFAcno & " and " & pTAcno & _
                    " and at.code between " & pFAcType & " and  " & pTAcType
                Else

                    ' For interest mode the opening balance is the sum of DueSilentInterest minus
                    ' RecSilentInterest on one TrnDate. That date is the latest OverDueHistory
                    ' date before the start date, taken across all accounts, or else the earliest
                    ' date on or after it. The whole expression falls back to 0.
                    If iForInterest = 1 Then

                        mSQLfld = " " & GetIsNullForSQL() & "((select Sum(IsNull(O.DueSilentInterest,0) - " & _
                                " IsNull(O.RecSilentInterest,0)) As OpBAL From OverDueHistory O" & _
                                " Where O.AcNo = A.AcNo And O.TrnDate = isnull((Select Max(TrnDate) From OverDueHistory" & _
                                " Where TrnDate < '" & GetDateStringForSQL(mvarStDate, False) & "'),(Select Min(TrnDate) From OverDueHistory" & _
                                " Where TrnDate >= '" & GetDateStringForSQL(mvarStDate, False) & "'))),0) as OpBAL "
                    Else
                        ' Otherwise the opening balance is the first Balances row on or after the
                        ' start date, ordered by TrnDate, falling back to the account's
                        ' clearbalance when no such row exists.
                        mSQLfld = " " & GetIsNullForSQL() & "((Select Top 1 bl.OpeningBalance From Balances bl where bl.BranchCode = " & mbranchcode & _
                            " And bl.Acno = a.acno and bl.trndate >=  '" & _
                            GetDateStringForSQL(mvarStDate, False) & "' Order By TrnDate),(am.clearbalance)) as OpBAL  "

                    End If

                    ' Credit and Debit are correlated subqueries per account and branch: crdr up
                    ' to 3 counts as credit and above 3 as debit. Interest mode takes only type 26
                    ' rows, and other runs take types below 26, both limited to authorised rows
                    ' with zero or null status. NPARevCredit comes from accountmaster and exists
                    ' only in this query. Closed accounts (status 9) are kept when their
                    ' closingDate is on or after the start date.
                    mSQL = "select c.empid,a.acno," & _
                         "a.name,a.customernumber,at.code,at.Alphacode," & _
                         "at.AccountName, " & GetIsNullForSQL() & "(( select " & GetIsNullForSQL() & "(sum(amount),0) as Amount from (select " & GetIsNullForSQL() & "(sum(amount),0) as Amount from " & tbl & " where acno = a.acno and branchcode = " & mbranchcode & _
                         " and authorised = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and crdr <=3 and " & IIf(iForInterest = 1, "type = 26", "type < 26") & _
                          "  and trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' ) x " & _
                          " ),0) as Credit, " & _
                         " am.revinterestind7 as NPARevCredit, " & _
                         " " & GetIsNullForSQL() & "((select sum(amount) from " & tbl & " where acno = a.acno and branchcode = " & mbranchcode & _
                          " and authorised = 1 and " & GetIsNullForSQL() & "(status,0) = 0 and crdr > 3 and " & IIf(iForInterest = 1, "type = 26", "type < 26") & " and trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' ),0) as Debit,  " & _
                         " " & mSQLfld & " ,a.branchcode,a.currencycode from " & _
                         "  accounts a " & _
                         " inner join accounttype at on a.actype = at.code " & _
                         " inner join accountmaster am on am.acno = a.acno and a.branchcode = am.branchcode " & _
                         " inner join customer c on a.customernumber = c.code " & _
                         " where a.basetype = 5" & _
                         " and (" & GetIsNullForSQL() & "(a.Status,0) <> 9 or (" & GetIsNullForSQL() & "(a.Status,0) = 9 and a.closingDate >= '" & GetDateStringForSQL(mvarStDate, False) & "'))" & _
                         " and a.branchcode = " & mbranchcode & " " & _
                         " and at.code between " & pFAcType & " and  " & pTAcType

                    ' reportOrder 0 limits by account number and 1 by customer number, ignoring
                    ' the account range. For 2, the account range applies only when the branch is
                    ' not the head office branch. Any other value adds no range, though the branch
                    ' filter above still applies.
                    If reportOrder = 0 Then '  Account wise
                        mSQL &= " and a.acno between " & pFAcno & "  and " & pTAcno
                    ElseIf reportOrder = 1 Then 'customer in wise
                        mSQL &= " and a.customernumber between " & fromCustNo & "  and " & toCustNo
                    ElseIf reportOrder = 2 Then '  branch wise
                        If Not mbranchcode = HOBRANCHCODE Then
                            mSQL &= " and a.acno between " & pFAcno & " and " & pTAcno
                        End If
                    End If

                    ' Only this branch orders rows; the Oracle query returns them in whatever
                    ' order the database gives.
                    mSQL &= " Order By a.acno "

                End If

                dt = OpenDataTable(mSQL, "", True)
                dv = dt.DefaultView
                ' Keeps an account only when at least one of the three amounts is nonzero. For
                ' example, OpBal 0, Credit 0, Debit 500 is kept, while all three at 0 is dropped.
                dv.RowFilter = "(Credit<>0 or Debit <> 0 or OpBal <> 0) "
                ' ToTable copies just the filtered rows into a new table, which replaces dt so the
                ' report is bound only to accounts with movement or balance.
                dt = dv.ToTable
                dt.AcceptChanges()

                ' The log entry is written only after the query succeeds, so a failing query is
                ' not logged here.
                AddToLog("GetLoanBalanceRegister", mSQL)

            End If
            ' Also reached when the report definition failed to load, since dt is then the
            ' original empty table.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The text objects are looked up by name in section 0 of PageHeaderArea1; a layout
            ' without these names throws, and the error is passed to the outer handler.
            CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            ' Any failure while setting the subtitle is swallowed, so the report is still returned
            ' without it.
            Try
                CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
            Catch ex As Exception
            End Try


            ' Binding happens after filtering, so the report sees only the rows that passed the
            ' amount filter.
            oReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return oReport.m_Report

        Catch exc As Exception
            ' The error is tagged with the name GetLoanBalanceRegister rather than this function's
            ' own name.
            Throw LANVOVEXError(exc, "GetLoanBalanceRegister", g_modName, True)
        End Try
    End Function

    'Inspection Report
    Public Function GetInspAuditRep(ByRef blnData As Boolean, ByVal pStInspNo As Integer, ByVal pToInspNo As Integer, ByVal InspDate As Date, ByVal InspToDate As Date, ByVal mworkingdate As Date _
                          , ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, _
                          ByVal mProgid As Integer, Optional ByVal pIsForSummary As Boolean = False, Optional ByVal reportOption As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        ' Returns either an inspection detail list (report 13524) or a summary (report 13551),
        ' chosen by pIsForSummary. The detail list is further split by mProgid.
        Dim mSQL As String
        Dim dt As New DataTable
        Dim oReport As New clsCallReport
        Dim cReportHead As String
        Dim dtDisbursement As New DataTable

        ' mSQL is never given a starting value. If the report fails to load, or mProgid is neither
        ' 79850 nor 79851, it stays Nothing and the empty check below returns Nothing.
        Try

            If Not pIsForSummary Then
                If oReport.GetReport(13524, VSTLEnums.RptFileTypeEnum.Crystal, True) Then

                    If mProgid = 79850 Then

                        ' Program 79850 lists every question of each inspection. The nature code
                        ' maps 0, 1 and 2 to Simple, Major and Serious, with any other code giving
                        ' null. Reporttype 1 marks this variant in the data.
                        mSQL = "select i.inspauto,u.alphacode,u.name, i.inspstartdate,i.remarks,t.quescode" & _
                               ",q.descr,i.inspbranch,b.name as Branchname,b.address1,b.address2,b.address3,b.city,b.state" & _
                               ",b.pin,b.phone1,b.phone2,b.email,t.OfficerRemarks , t.ManagerRemarks,1 as Reporttype " & _
                               "  ,case t.nature when 0 then 'Simple' when 1 then 'Major' when 2 then 'Serious' end naturestatus,periodindays,daysdescr " & _
                               " from inspectionallocation i, inspectiontrn t, questionmaster q, users u, branchmaster b " & _
                               " where i.inspauto =t.inspauto and t.quescode =q.code and i.inspofficer=u.code and i.inspbranch = b.code and i.inspauto between  " & pStInspNo & " and " & pToInspNo & _
                              " and  i.inspstartdate between '" & GetDateStringForSQL(InspDate, False) & "' and '" & GetDateStringForSQL(InspToDate, False) & "' "

                        cReportHead = "Inspection/Audit List "
                        ' reportOption 2 keeps questions with status 2 and 3 keeps every other
                        ' status. 4 keeps non-2 questions whose days from inspection start to the
                        ' working date exceed the question's periodindays. For example, a start 19
                        ' days before the working date with periodindays 15 is due. Option 1, 0 or
                        ' any other value adds no filter, and only 1 to 4 add a heading suffix.
                        Select Case reportOption
                            Case 1 'All
                                mSQL &= " "
                                cReportHead += "(ALL)"
                            Case 2 'OK
                                mSQL &= " and " & GetIsNullForSQL() & "(t.status,0) =2"
                                cReportHead += "(OK)"
                            Case 3 'Outstanding
                                mSQL &= " and " & GetIsNullForSQL() & "(t.status,0) <> 2"
                                cReportHead += "(Outstanding)"
                            Case 4 'Due
                                mSQL &= " and " & GetIsNullForSQL() & "(t.status,0) <> 2 and datediff(d,i.inspstartdate,'" _
                                                & GetDateStringForSQL(mworkingdate, False) & "') > isnull(q.periodindays,0) "
                                cReportHead += "(Due)"
                        End Select
                        mSQL &= " order by i.inspauto,quescode "

                    ElseIf mProgid = 79851 Then

                        ' Program 79851 always lists only questions whose status is not 2, without
                        ' the nature and period columns, and marks rows with Reporttype 2.
                        mSQL = "select i.inspauto,u.alphacode,u.name, i.inspstartdate,i.remarks,t.quescode,q.descr,i.inspbranch,b.name as Branchname,b.address1,b.address2,b.address3,b.city,b.state,b.pin,b.phone1,b.phone2,b.email,t.OfficerRemarks , t.ManagerRemarks,2 as Reporttype from inspectionallocation i, inspectiontrn t, questionmaster q, users u, branchmaster b " & _
                        " where i.inspauto =t.inspauto and t.quescode =q.code and i.inspofficer=u.code and i.inspbranch = b.code and i.inspauto between  " & pStInspNo & " and " & pToInspNo & _
                        " and  i.inspstartdate between '" & GetDateStringForSQL(InspDate, False) & "' and '" & GetDateStringForSQL(InspToDate, False) & "'  and " & GetIsNullForSQL() & _
                        "(t.status,0) <> 2 order by i.inspauto,quescode "

                        cReportHead = "Pending Inspection/Audit List "
                    End If
                End If
            Else
                If oReport.GetReport(13551, VSTLEnums.RptFileTypeEnum.Crystal, True) Then

                    ' The summary unions two sets. CurInsp 1 holds inspections whose branch
                    ' working date lies between AuditStartdate and insenddate, and CurInsp 2 holds
                    ' those whose working date is past insenddate. Inspections not yet started by
                    ' the working date appear in neither.
                    mSQL = " select 1 as CurInsp,i.*,bm.name as Branchname,u.name as Officer,u.alphacode,TotalRec,TotalQueryComplete,TotalQueryFound,TotalCheckingPending " & _
                        " from inspectionallocation i " & _
                        " left outer join (select inspauto,count(*) as TotalRec from InspectionTrn group by inspauto ) a on i.inspauto=a.inspauto " & _
                        " left outer join (select inspauto,count(*) as TotalQueryComplete from InspectionTrn where status = 2 group by inspauto ) b on i.inspauto=b.inspauto " & _
                        " left outer join (select inspauto,count(*) as TotalQueryFound from InspectionTrn where isnull(status,0)<>2 and officerremarks is not null group by inspauto ) c on i.inspauto=c.inspauto " & _
                        " left outer join (select inspauto,count(*) as TotalCheckingPending from InspectionTrn where isnull(status,0)<>2 and officerremarks is null group by inspauto ) d on i.inspauto=d.inspauto " & _
                        " ,branchmaster bm,users u" & _
                        " where i.inspbranch = bm.code And u.code = i.inspofficer " & _
                        " and  bm.workingdate between i.AuditStartdate  and insenddate "

                    ' The number and date filters must be repeated for each half of the union,
                    ' because each select is filtered on its own.
                    mSQL &= " and i.inspauto between  " & pStInspNo & " and " & pToInspNo & _
                    " and  i.inspstartdate between '" & GetDateStringForSQL(InspDate, False) & "' and '" & GetDateStringForSQL(InspToDate, False) & "' "

                    mSQL &= " union all select 2 as CurInsp,i.*,bm.name as Branchname,u.name as Officer,u.alphacode ,TotalRec,TotalQueryComplete,TotalQueryFound,TotalCheckingPending " & _
                        " from inspectionallocation i " & _
                        " left outer join (select inspauto,count(*) as TotalRec from InspectionTrn group by inspauto ) a on i.inspauto=a.inspauto " & _
                        " left outer join (select inspauto,count(*) as TotalQueryComplete from InspectionTrn where status = 2 group by inspauto ) b on i.inspauto=b.inspauto " & _
                        " left outer join (select inspauto,count(*) as TotalQueryFound from InspectionTrn where isnull(status,0)<>2 and officerremarks is not null group by inspauto ) c on i.inspauto=c.inspauto " & _
                        " left outer join (select inspauto,count(*) as TotalCheckingPending from InspectionTrn where isnull(status,0)<>2 and officerremarks is null group by inspauto ) d on i.inspauto=d.inspauto " & _
                        " ,branchmaster bm,users u" & _
                        " where i.inspbranch = bm.code And u.code = i.inspofficer " & _
                        " and   bm.workingdate > insenddate "
                    mSQL &= " and i.inspauto between  " & pStInspNo & " and " & pToInspNo & _
                    " and  i.inspstartdate between '" & GetDateStringForSQL(InspDate, False) & "' and '" & GetDateStringForSQL(InspToDate, False) & "' "

                    ' Sorting by inspauto then CurInsp keeps both rows for the same inspection
                    ' together.
                    mSQL &= " order by i.inspauto,Curinsp"

                    cReportHead = "Summary of Inspection/Audit "
                End If
            End If

            ' IsNullOrEmpty covers both the unset Nothing case and an empty string.
            If String.IsNullOrEmpty(mSQL) Then
                blnData = False
                Return Nothing
            End If

            ' Unlike the loan register, the SQL is logged before the query runs.
            AddToLog("GetInspectionReport", mSQL)
            dt = OpenDataTable(mSQL, "", True)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The table is bound before the header texts are set; the order does not matter
            ' because they are separate report objects.
            oReport.m_Report.Database.Tables(0).SetDataSource(dt)

            ' Formatting with an en-US culture keeps the month abbreviation in English whatever
            ' the thread culture is. The heading text already ends with a space, so the title
            ' shows two spaces before "As on".
            CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = cReportHead & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(oReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return oReport.m_Report
        Catch exc As Exception
            ' Errors are tagged GetInspectionReport, the same name used for the log entry above.
            Throw LANVOVEXError(exc, "GetInspectionReport", g_modName, True)
        End Try
    End Function

End Class
