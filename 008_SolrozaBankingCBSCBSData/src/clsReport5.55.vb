' Builds three Crystal Reports registers for loan and society accounts. Each method loads a report
' template through clsCallReport.GetReport and builds SQL from its parameters and the database
' type. It fills a DataTable through OpenDataTable, writes the header text objects and binds the
' table to the template's first database table. The ByRef blnData flag tells the caller whether
' rows were found; when it is False the method returns Nothing instead of a report. Any exception
' is rethrown through LANVOVEXError, tagged with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Cash Audit Reports"

    ''' <summary>
    ''' Lists loan accounts whose AcType lies between pFAcType and pTAcType, with their LimitAccount
    ''' resolution details, a balance total and a count of non-zero balances. When DirctDistrictBank
    ''' is 0, the totals cover the accounts whose societyacno points at the listed account, and City
    ''' is the name of the listed account's own society account. Otherwise the totals cover only the
    ''' listed account, and City is its own name. The DirctDistrictBank value is also returned as a
    ''' constant DirectDistrictBank column so the report can read it.
    ''' </summary>
    Function GetResolutionWiseSocOutstandingReg(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal resolutionNo As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal DirctDistrictBank As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSqlStr As New Text.StringBuilder
        Dim Accountdt As New DataTable
        Dim clsCallReport As New clsCallReport

        Try

            ' If the template fails to load, no query runs and Accountdt stays empty. The row
            ' check below then returns Nothing with blnData set to False.
            If clsCallReport.GetReport(ReportID.Outstanding_ACTypeWise_Register, RptFileTypeEnum.rptStdFormA4V, True) Then
                If DirctDistrictBank = 0 Then
                    mSqlStr.Length = 0
                    ' The two correlated subqueries run once per listed account. ClearBalance sums
                    ' the AccountMaster balances of its member accounts. NoOfRecord counts only
                    ' members whose balance is non-zero. Status 9 is excluded everywhere, and
                    ' GetIsNullForSQL maps a null status or balance to 0, so those rows are kept.
                    mSqlStr.Append("select " & DirctDistrictBank & " as DirectDistrictBank, a.AcNo,A.name,'' StatmentDate,LM.ResolutionNo,a.customernumber ,LM.ResolutionDate ,  (select name from accounts where acno =a.societyacno) City, " & _
                                   " (select sum(ClearBalance) from accountmaster where acno in (select acno from accounts where societyacno = A.acno and " & GetIsNullForSQL() & "(status,0) <> 9 )) ClearBalance , " & _
                                   "(select count(acno) from accountmaster where acno in (select acno from accounts where societyacno = A.acno and " & GetIsNullForSQL() & "(status,0) <> 9  and " & _
                                        GetIsNullForSQL() & "(ClearBalance,0) <> 0 )) NoOfRecord " & _
                                   " from Accounts a,AccountMaster AM,LimitAccount LM where  " & GetIsNullForSQL() & "(a.status,0) <> 9 and A.AcNo = AM.AcNo and A.AcNo = LM.AcNo and A.Basetype = " & BaseTypeEnum.LoanAccounts & _
                                   " and a.AcType between " & pFAcType & " and " & pTAcType)
                    ' "00" (after trimming) means no resolution filter, so every resolution is
                    ' listed. Any other value is matched case-insensitively, with single quotes
                    ' doubled so the value stays inside the SQL literal; for example, ab'1 becomes
                    ' 'AB''1'.
                    If resolutionNo.Trim <> "00" Then
                        mSqlStr.Append(" and UPPER(LM.ResolutionNo)='" & resolutionNo.Trim.ToUpper.Replace("'", "''") & "'")
                    End If
                    mSqlStr.Append(" Order by a.acno")
                    Accountdt = OpenDataTable(mSqlStr.ToString)
                Else
                    mSqlStr.Length = 0
                    ' Same column list as the society branch, but the subqueries match acno =
                    ' A.acno. Each row's totals therefore describe the account itself: NoOfRecord
                    ' is 1 when its balance is non-zero and 0 otherwise.
                    mSqlStr.Append("select " & DirctDistrictBank & " as DirectDistrictBank, a.AcNo,A.name,'' StatmentDate,LM.ResolutionNo,a.customernumber ,LM.ResolutionDate ,  a.Name as  City, " & _
                                       " (select sum(ClearBalance) from accountmaster where acno in (select acno from accounts where acno = A.acno and " & GetIsNullForSQL() & "(status,0) <> 9 )) ClearBalance , " & _
                                       "(select count(acno) from accountmaster where acno in (select acno from accounts where acno = A.acno and " & GetIsNullForSQL() & "(status,0) <> 9  and " & _
                                            GetIsNullForSQL() & "(ClearBalance,0) <> 0 )) NoOfRecord " & _
                                       " from Accounts a,AccountMaster AM,LimitAccount LM where  " & GetIsNullForSQL() & "(a.status,0) <> 9 and A.AcNo = AM.AcNo and A.AcNo = LM.AcNo and A.Basetype = " & BaseTypeEnum.LoanAccounts & _
                                       " and a.AcType between " & pFAcType & " and " & pTAcType)
                    ' Same "00" rule as above. The order of ToUpper and Trim differs from the
                    ' society branch but gives the same text.
                    If resolutionNo.Trim <> "00" Then
                        mSqlStr.Append(" and UPPER(LM.ResolutionNo)='" & resolutionNo.ToUpper.Trim.Replace("'", "''") & "'")
                    End If
                    mSqlStr.Append(" Order by a.acno")
                    Accountdt = OpenDataTable(mSqlStr.ToString)
                End If
            End If

            ' The SQL is logged even when the template did not load, in which case the builder is
            ' still empty.
            AddToLog("GetResolutionWiseSocOutstandingReg", mSqlStr.ToString)
            If Accountdt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' For a single resolution, the detail rows stay visible and both group sections are
            ' hidden. For "00", the detail section, group header and City field are suppressed and
            ' the group footer is shown, so the printout carries only the footer lines. The title
            ' also switches to the district-wise wording.
            If resolutionNo.Trim <> "00" Then
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Resolution Wise Society Outstanding Register AS On " & mworkingdate.ToString("dd/MM/yyyy") & " and ResolutionNo No " & resolutionNo.Trim
                clsCallReport.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                clsCallReport.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = True
            Else
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "District Wise Outstanding Register AS On " & mworkingdate.ToString("dd/MM/yyyy")
                clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtCity").ObjectFormat.EnableSuppress = True
                clsCallReport.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
                clsCallReport.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                clsCallReport.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = False
            End If
            ' Header fields common to every run. The system date comes from the machine clock, not
            ' mworkingdate. The user line reads, for example, "User ID : abc/3" for userid abc on
            ' terminal 3.
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid


            ' The template's first table must accept the column names produced by the query above,
            ' because the DataTable is bound to it directly.
            clsCallReport.m_Report.Database.Tables(0).SetDataSource(Accountdt)
            blnData = True
            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetResolutionWiseSocOutstandingReg", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Reports credits (Crdr 1, 2 or 3) that are authorised, have status 0, fall between mStartDate
    ''' and mEndDate and belong to accounts pFAcNo through pTAcNo. Only accounts whose type is a
    ''' direct society, or has socormemType 2 or 4, are included. Rows for the working date come
    ''' from DailyTransactions, and rows for earlier dates come from mTableName. When the range
    ''' covers both, the two SELECTs are joined with UNION.
    ''' </summary>
    Function GetStatOfInstallmentRecCredited(ByRef blnData As Boolean, ByVal pFAcNo As Long, ByVal pTAcNo As Long, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal DateBankGroup As Short = 1, Optional ByVal iDetailSummary As Short = 1) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSqlStr As New Text.StringBuilder
        Dim mTableName As String
        Dim Accountdt As New DataTable
        Dim mFinalReportNo As Long = 0
        Dim clsCallReport As New clsCallReport

        Try

            ' Source table choice. With start = end = working date, DailyTransactions is used.
            ' With start 5 Mar and end 20 Mar in the same year, and a start that is not the
            ' working date, the month table comes from GetTrnMonthTableName. With start 25 Feb and
            ' end 10 Mar, MonthlyTransactions is used. mTableName is read only when the start date
            ' differs from the working date.
            If mStartDate = mEndDate And mStartDate = mworkingdate Then
                mTableName = "DailyTransactions"
            End If


            If mStartDate <> mworkingdate And mStartDate.Month = mEndDate.Month And mStartDate.Year = mEndDate.Year Then
                mTableName = GetTrnMonthTableName(mStartDate, True)
            End If

            If mStartDate.Month <> mEndDate.Month Or mStartDate.Year <> mEndDate.Year Then
                mTableName = "MonthlyTransactions"
            End If

            ' DateBankGroup 2 picks the summary template when iDetailSummary is 1 and the detailed
            ' template otherwise. Every other DateBankGroup value uses the RetReg template. The
            ' query shape itself depends only on iDetailSummary.
            If DateBankGroup = 1 Then        'ActypeWise
                mFinalReportNo = ReportID.Statement_of_Installment_Recd_Credited_to_Share_Capital_RetReg
            ElseIf DateBankGroup = 2 Then    'Bankwise Group
                If iDetailSummary = 1 Then
                    mFinalReportNo = ReportID.Statement_of_Installment_Recd_Credited_to_Share_Capital_Summary
                Else
                    mFinalReportNo = ReportID.Statement_of_Installment_Recd_Credited_to_Share_Capital_Detailed
                End If
            Else                              'DateWise
                mFinalReportNo = ReportID.Statement_of_Installment_Recd_Credited_to_Share_Capital_RetReg
            End If
            If clsCallReport.GetReport(mFinalReportNo, RptFileTypeEnum.rptStdFormA4V, True) Then

                ' With iDetailSummary 2, amounts are summed per society account AM. AM is the
                ' account itself for direct-society types, or the account named in its societyacno
                ' for socormemType 2 or 4. The result column AcNo actually carries
                ' AM.CustomerNumber.
                If iDetailSummary = 2 Then
                    If mEndDate = mworkingdate Then
                        mSqlStr.Length = 0
                        mSqlStr.Append(" Select AM.CustomerNumber As AcNo, AM.Name, Sum(DT.Amount) As Amount " & _
                                             " From DailyTransactions DT, Accounts A, AccountType AT, Accounts AM " & _
                                             " Where dt.AcNo = A.AcNo And A.AcType = AT.Code And DT.Crdr in (1,2,3) " & _
                                             " And " & GetIsNullForSQL() & "(DT.Authorised,0)=1 and " & GetIsNullForSQL() & "(DT.Status,0) = 0 " & _
                                             " And DT.TrnDate Between '" & GetDateStringForSQL(mStartDate) & "' And '" & GetDateStringForSQL(mEndDate) & "' And ((At.isdirectsociety=1 and  a.Acno = AM.ACno) or (AT.socormemType in (2,4) and a.societyacno = AM.ACno)) " & _
                                             " and DT.Acno between " & pFAcNo & " and " & pTAcNo & _
                                             " Group By" & _
                                             " AM.CustomerNumber, AM.Name ")
                    End If
                    ' UNION is inserted only when both parts will be present: earlier dates from
                    ' mTableName and the working date from DailyTransactions. Both parts use the
                    ' full date range, and each is grouped on its own, so a society with credits
                    ' in both sources yields one row per source.
                    If mStartDate <> mworkingdate AndAlso mEndDate = mworkingdate Then mSqlStr.Append(" union ")
                    If mStartDate <> mworkingdate Then
                        mSqlStr.Append(" Select AM.CustomerNumber As AcNo, AM.Name, Sum(DT.Amount) As Amount " & _
                                             " From " & mTableName & " DT, Accounts A, AccountType AT, Accounts AM " & _
                                             " Where dt.AcNo = A.AcNo And A.AcType = AT.Code And DT.Crdr in (1,2,3) " & _
                                             " And " & GetIsNullForSQL() & "(DT.Authorised,0)=1 and " & GetIsNullForSQL() & "(DT.Status,0) = 0 " & _
                                             " And DT.TrnDate Between '" & GetDateStringForSQL(mStartDate) & "' And '" & GetDateStringForSQL(mEndDate) & "' And ((At.isdirectsociety=1 and  a.Acno = AM.ACno) or (AT.socormemType in (2,4) and a.societyacno = AM.ACno)) " & _
                                             " and DT.Acno between " & pFAcNo & " and " & pTAcNo & _
                                             " Group By" & _
                                             " AM.CustomerNumber, AM.Name ")
                    End If
                Else
                    ' The detailed form returns one distinct row per transaction. Each row carries
                    ' its resolution, the LoanDetails principal, the society account's name as
                    ' District, and the instalment label.
                    If mEndDate = mworkingdate Then
                        mSqlStr.Length = 0
                        mSqlStr.Append("select distinct D.Acno,D.trndate,A.Name,LM.ResolutionNo,LM.ResolutionDate,D.Amount, " & _
                                       " AM.Name  District,Inst.InstallmentNo,LD.Principle " & _
                                       " from DailyTransactions D left outer join ")
                        ' The derived table Inst labels each account's schedule rows with
                        ' paymentdate in the range and status 0. Serial 5 alone gives "5", and
                        ' serials 3 to 5 give "3 - 5". Oracle needs to_char and ||, while other
                        ' databases need cast and +. Because this is a left outer join,
                        ' transactions with no matching schedule row keep a null InstallmentNo.
                        If DBType = DataBaseTypeEnum.Oracle Then
                            mSqlStr.Append(" (select acno,case when min(serialno) = max(serialno) then to_char(max(serialno)) else to_char(min(serialno)) || ' - ' || to_char(max(serialno)) end InstallmentNo from loanrepaymentsschedule where paymentdate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "' and " & GetIsNullForSQL() & "(status,0) = 0 group by acno) Inst on D.acno = Inst.acno ")
                        Else
                            mSqlStr.Append(" (select acno,case when min(serialno) = max(serialno) then cast(max(serialno) as varchar) else cast(min(serialno) as varchar)+' - '+ cast(max(serialno) as varchar) end InstallmentNo from loanrepaymentsschedule where paymentdate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "' and " & GetIsNullForSQL() & "(status,0) = 0 group by acno) Inst on D.acno = Inst.acno ")
                        End If
                        ' Besides the society match, the account type must agree on both Basetype
                        ' and Code. The account must also have LimitAccount and LoanDetails rows,
                        ' or the transaction is dropped.
                        mSqlStr.Append(",Accounts A,LimitAccount LM,LoanDetails LD,accounts AM,accounttype AT where D.Acno = A.Acno and D.AcNo = LM.Acno and D.Acno = LD.Acno and A.Basetype = At.Basetype and A.Actype=At.Code and " & GetIsNullForSQL() & "(D.Authorised,0)=1 and " & GetIsNullForSQL() & "(D.Status,0) = 0 and ((At.isdirectsociety=1 and  a.Acno = AM.ACno) or (AT.socormemType in (2,4) and a.societyacno = AM.ACno))  and D.Acno between " & pFAcNo & " and " & pTAcNo & " and D.Crdr in (1,2,3)  and (At.isdirectsociety=1 or AT.socormemType in (2,4))  and D.TrnDate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "'")
                    End If
                    If mStartDate <> mworkingdate AndAlso mEndDate = mworkingdate Then mSqlStr.Append(" union ")
                    If mStartDate <> mworkingdate Then
                        mSqlStr.Append("select distinct D.Acno,D.trndate,A.Name,LM.ResolutionNo,LM.ResolutionDate,d.Amount, " & _
                                       " AM.Name  District,Inst.InstallmentNo,LD.Principle " & _
                                       " from " & mTableName & " D left outer join ")
                        If DBType = DataBaseTypeEnum.Oracle Then
                            mSqlStr.Append(" (select acno,case when min(serialno) = max(serialno) then to_char(max(serialno)) else to_char(min(serialno)) || ' - ' || to_char(max(serialno)) end InstallmentNo from loanrepaymentsschedule where paymentdate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "' and " & GetIsNullForSQL() & "(status,0) = 0 group by acno) Inst on D.acno = Inst.acno ")
                        Else
                            mSqlStr.Append(" (select acno,case when min(serialno) = max(serialno) then cast(max(serialno) as varchar) else cast(min(serialno) as varchar)+' - '+ cast(max(serialno) as varchar) end InstallmentNo from loanrepaymentsschedule where paymentdate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "' and " & GetIsNullForSQL() & "(status,0) = 0 group by acno) Inst on D.acno = Inst.acno ")
                        End If
                        mSqlStr.Append(" ,Accounts A,LimitAccount LM,LoanDetails LD,accounts AM,accounttype AT where D.Acno = A.Acno and D.AcNo = LM.Acno and D.Acno = LD.Acno and A.Basetype = At.Basetype and A.Actype=At.Code and " & GetIsNullForSQL() & "(D.Authorised,0)=1 and " & GetIsNullForSQL() & "(D.Status,0) = 0 and ((At.isdirectsociety=1 and  a.Acno = AM.ACno) or (AT.socormemType in (2,4) and a.societyacno = AM.ACno))  and D.Acno between " & pFAcNo & " and " & pTAcNo & " and D.Crdr in (1,2,3)  and (At.isdirectsociety=1 or AT.socormemType in (2,4))  and D.TrnDate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "'")
                    End If
                End If

                ' The query runs only when the template loaded. Otherwise Accountdt stays empty
                ' and the row check returns Nothing.
                Accountdt = OpenDataTable(mSqlStr.ToString)
            End If
            AddToLog("GetStatOfInstallmentRecCredited", mSqlStr.ToString)

            If Accountdt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The title text is fixed, apart from the working date appended at its end.
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Statement showing the installemnts Received & Credited into Govt. Treasury Of Govt. Share Contribution to Share Capital of Agricultural Primaries Register AS On " & mworkingdate.ToString("dd/MM/yyyy")
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid

            clsCallReport.m_Report.Database.Tables(0).SetDataSource(Accountdt)
            blnData = True
            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatOfInstallmentRecCredited", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Works in two passes. The first query lists distinct pairs of account and resolution. A
    ''' scalar query is then run for each pair to get the balance total and member count, and the
    ''' results are copied into accMsterdt, which becomes the report's data source.
    ''' </summary>
    Function GetMemberWiseAcOutstandingReg(ByRef blnData As Boolean, ByVal pFAcNo As Long, ByVal pTAcNo As Long, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal DirectDistrictBank As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSqlStr As String
        Dim accdt As New DataTable
        Dim accMsterdt As New DataTable
        Dim acrow, acMcrow As DataRow
        Dim mData As String = ""
        Dim clsCallReport As New clsCallReport
        Try


            If clsCallReport.GetReport(ReportID.Member_Wise_AC_Outstanding_Register, RptFileTypeEnum.rptStdFormA4V, True) Then

                If DirectDistrictBank = 0 Then
                    ' The inner select keeps loan accounts in the acno range whose status is not
                    ' 9, or is 9 with a ClosingDate on or before the working date. Here the join
                    ' on b.societyacno returns one row per distinct resolution found on the
                    ' society's member accounts.
                    mSqlStr = "select distinct LM.Resolutionno,a.acno,A.Name,A.CustomerNumber,LM.ResolutionDate from   " & _
                            "(select a.AcNo,A.name,A.CustomerNumber from Accounts a  where A.Basetype = " & BaseTypeEnum.LoanAccounts & " and a.acno between " & pFAcNo & " and " & pTAcNo & " and (a.Status <> 9 or (a.Status=9 and a.ClosingDate <= '" & GetDateStringForSQL(mworkingdate) & "')))   a,Accounts b,limitaccount LM where b.societyacno = a.acno and b.acno =LM.Acno order by a.acno "
                Else
                    ' With a direct district bank, b is the account itself, so each row carries
                    ' that account's own resolution.
                    mSqlStr = "select distinct LM.Resolutionno,a.acno,A.Name,A.CustomerNumber,LM.ResolutionDate from   " & _
                            "(select a.AcNo,A.name,A.CustomerNumber from Accounts a  where A.Basetype = " & BaseTypeEnum.LoanAccounts & " and a.acno between " & pFAcNo & " and " & pTAcNo & " and (a.Status <> 9 or (a.Status=9 and a.ClosingDate <= '" & GetDateStringForSQL(mworkingdate) & "')))   a,Accounts b,limitaccount LM where b.acno = a.acno and b.acno =LM.Acno order by a.acno "
                End If


                accdt = OpenDataTable(mSqlStr)

                ' The condition 1=2 returns no rows but gives accMsterdt its columns.
                ' ResolutionDate is cast to a date type that differs by database, so the copied
                ' resolution dates fit the column.
                If DBType = DataBaseTypeEnum.Oracle Then
                    accMsterdt = OpenDataTable("select AcNo,Name,'' Resolutionno,'' NoOfMember,'' Balance,CustomerNumber,cast('" & GetDateStringForSQL(Now.Date) & "' as date) as ResolutionDate from accounts where 1=2")
                Else
                    accMsterdt = OpenDataTable("select AcNo,Name,'' Resolutionno,'' NoOfMember,'' Balance,CustomerNumber,cast('" & GetDateStringForSQL(Now.Date) & "' as datetime) as ResolutionDate from accounts where 1=2")
                End If


                ' An empty first pass ends here, before any per-row queries run.
                If accdt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                For Each acrow In accdt.Rows
                    If DirectDistrictBank = 0 Then
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' Sum and count are returned in one scalar as "sum*count". For
                            ' example, "1500*3" gives a Balance of 1500 and a NoOfMember of 3.
                            mSqlStr = "select to_char(Sum(ClearBalance))  || '*' || to_char(Count(b.AcNo))"
                        Else
                            mSqlStr = "select cast(Sum(ClearBalance) as varchar)  +'*'+ cast(Count(b.AcNo) as varchar)"
                        End If
                        ' Totals cover the society's member accounts that carry the same
                        ' resolution, matched case-insensitively with quotes doubled. The status
                        ' and closing-date rule is the same as in the first pass.
                        mSqlStr = mSqlStr & " from Accounts b,limitaccount LM,Accountmaster AM " & _
                         " where b.societyacno = " & acrow("ACNo") & " and B.Acno = AM.ACno and b.acno =LM.Acno and UPPER(LM.Resolutionno)='" & acrow("Resolutionno").ToString.ToUpper.Trim.Replace("'", "''") & "'" & " and (b.Status <> 9 or (b.Status=9 and b.ClosingDate <= '" & GetDateStringForSQL(mworkingdate) & "'))"
                    Else
                        If DBType = DataBaseTypeEnum.Oracle Then
                            mSqlStr = "select to_char(Sum(ClearBalance))   || '*' || to_char(Count(b.AcNo))"
                        Else
                            mSqlStr = "select cast(Sum(ClearBalance) as varchar)  +'*'+ cast(Count(b.AcNo) as varchar)"
                        End If
                        mSqlStr = mSqlStr & " from Accounts b,limitaccount LM,Accountmaster AM " & _
                         " where b.acno = " & acrow("ACNo") & " and B.Acno = AM.ACno and b.acno =LM.Acno and UPPER(LM.Resolutionno)='" & acrow("Resolutionno").ToString.ToUpper.Trim.Replace("'", "''") & "'" & " and (b.Status <> 9 or (b.Status=9 and b.ClosingDate <= '" & GetDateStringForSQL(mworkingdate) & "'))"
                    End If
                    ' A blank result sets both figures to 0. Non-blank text comes from the
                    ' concatenation above, so it contains the '*' that the Split indexes rely on.
                    mData = ExecuteScalar(mSqlStr)

                    ' Identity and resolution fields are copied unchanged from the first-pass row.
                    acMcrow = accMsterdt.NewRow
                    acMcrow("AcNo") = acrow("ACNo")
                    acMcrow("Name") = acrow("Name")
                    acMcrow("CustomerNumber") = acrow("CustomerNumber")
                    acMcrow("Resolutionno") = acrow("Resolutionno")
                    acMcrow("ResolutionDate") = acrow("ResolutionDate")
                    If mData.Trim <> "" Then
                        acMcrow("NoOfMember") = Split(mData, "*")(1)
                        acMcrow("Balance") = Split(mData, "*")(0)
                    Else
                        acMcrow("NoOfMember") = 0
                        acMcrow("Balance") = 0
                    End If

                    accMsterdt.Rows.Add(acMcrow)

                Next
            End If

            ' mSqlStr is overwritten on each loop pass, so only the last per-row query is logged.
            AddToLog("GetMemberWiseAcOutstandingReg", mSqlStr)
            ' This is reached with no rows when the template failed to load, because the loop
            ' never ran.
            If accMsterdt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Member Wise Account Outstanding Register AS On " & mworkingdate.ToString("dd/MM/yyyy")
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
            CType(clsCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid


            ' The template's first table is bound to the assembled rows, not to a query result.
            clsCallReport.m_Report.Database.Tables(0).SetDataSource(accMsterdt)
            blnData = True

            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMemberWiseAcOutstandingReg", g_modName)
        End Try
    End Function
#End Region

End Class
