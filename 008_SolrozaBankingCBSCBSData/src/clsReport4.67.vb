' Builds three Crystal Reports documents: a CFA transaction list for one date, a society/member
' overdue list, and a card transaction list. Each method follows the same path. It concatenates
' its filter values into a SQL string, fills a DataTable through OpenDataTable, logs the SQL with
' AddToLog, loads a report layout by numeric id through a fresh clsCallReport, writes header text
' objects, and binds the table as the report's data source. The ByRef blnData flag tells the
' caller whether rows were found; when none are, the method returns Nothing. Errors are wrapped by
' LANVOVEXError and rethrown. The first two methods branch on DBType: Oracle takes the first row
' of a subquery with a ROWNUM wrapper, while other databases use TOP 1.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports System.Text

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Lists cfatransactions rows for one transaction date, branch and account type whose
    ''' BorrowerAcno is nonzero. Each row is joined to its account and account type. If GetReport
    ''' returns False, the function reaches its end and returns Nothing, with blnData left as the
    ''' caller passed it.
    ''' </summary>
    Function GetCFALedgerWiseTransactionList(ByRef blnData As Boolean, ByVal mTrnDate As Date, _
                               ByVal mAcType As Short, ByVal Crdr As Short, ByVal mworkingdate As Date, _
                               ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Int32, _
                               Optional ByVal RepSubTitle As String = "") As ReportDocument
        Dim mstrSQLQuery As String
        Dim mstrSelectionFormula As String
        Dim RptDoc As ReportDocument
        Dim dtTemp As DataTable = New DataTable
        Dim clsCallReport As clsCallReport = New clsCallReport
        mstrSelectionFormula = String.Empty

        Try
            ' The two query texts differ only in how Rate1 is taken, as the first matching
            ' intratemaster row ordered by startingdate; any other change must be made in both
            ' branches.
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Crdr selects the stored crdr code: Crdr = 1 gives "c.crdr = 3", and any other
                ' value, such as 0 or 2, gives "c.crdr = 6". mworkingdate is turned into text by
                ' VB's default Date-to-String conversion and returned as a constant WorkingDate
                ' column. Rate1 falls back to 0 when the account has no intratemaster row with
                ' Auto > 0.
                mstrSQLQuery = "Select at.glaccountnumber, c.Trndate,a.Name, a.actype,c.Acno," & GetIsNullForSQL() & _
                              "(c.borrowerAcno,0) as BorrowerAcno,c.RBIAcNo,C.CurrentAcno,C.TrnAmount,c.Particulars,'" & _
                               mworkingdate & "' as WorkingDate, at.alphacode,at.accountName," & " " & GetIsNullForSQL() & _
                              "((Select * From (Select rate1 from intratemaster where acno = c.acno and branchcode = c.branchcode and Auto > 0  order by startingdate)Where RowNum<=1),0) as Rate1   " & _
                              " from cfatransactions c , accounttype at ,accounts a  " & _
                              " where c.crdr = " & IIf(Crdr = 1, "3", "6") & " and trndate = '" & GetDateStringForSQL(mTrnDate, False) & _
                              "' and c.branchcode = " & mbranchcode & " " & " and at.code = " & mAcType & " " & _
                              " and " & GetIsNullForSQL() & "(c.BorrowerAcno,0) <> 0 " & _
                              " and a.acno =c.acno and a.actype = at.code order by c.Acno "
            Else
                mstrSQLQuery = "Select at.glaccountnumber, c.Trndate,a.Name, a.actype,c.Acno," & GetIsNullForSQL() & _
                               "(c.borrowerAcno,0) as BorrowerAcno,c.RBIAcNo,C.CurrentAcno,C.TrnAmount,c.Particulars,'" & _
                               mworkingdate & "' as WorkingDate, at.alphacode,at.accountName," & " " & GetIsNullForSQL() & _
                               "((Select top 1 rate1 from intratemaster where acno = c.acno and branchcode = c.branchcode and Auto > 0  order by startingdate),0) as Rate1   " & _
                               " from cfatransactions c , accounttype at ,accounts a  " & _
                               " where c.crdr = " & IIf(Crdr = 1, "3", "6") & " and trndate = '" & GetDateStringForSQL(mTrnDate, False) & _
                               "' and c.branchcode = " & mbranchcode & " " & " and at.code = " & mAcType & " " & _
                               " and " & GetIsNullForSQL() & "(c.BorrowerAcno,0) <> 0 " & _
                               " and a.acno =c.acno and a.actype = at.code order by c.Acno "

            End If
            ' Logging follows the fetch, so a query that throws inside OpenDataTable goes to the
            ' Catch block without being logged here.
            dtTemp = OpenDataTable(mstrSQLQuery, "", True)
            AddToLog("GetCFALedgerWiseTransactionList", mstrSQLQuery)
            ' With no rows, no report is loaded, and the caller gets Nothing with blnData set to
            ' False.
            If dtTemp.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If

            If clsCallReport.GetReport(10240, RptFileTypeEnum.RPT, True) Then

                ' txtBnkName and txtUseID are set outside the inner Try, so the layout must
                ' contain both. The user line reads as userid, " / ", terminalid, for example "u1
                ' / 3".
                CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                ' Failures setting RepTitle or txtBnkName1 are ignored, so a layout lacking either
                ' object still gets its data bound and returned.
                Try
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle 'SUB HEADER
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader 'MAIN Header
                Catch ex As Exception

                End Try

                ' Only the layout's first table is bound; its field names must match the query's
                ' column aliases.
                clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                blnData = True
                Return clsCallReport.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, String.Concat("GetCFALedgerWiseTransactionList"), g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds an overdue list of society accounts in the given account-number and account-type
    ''' ranges, restricted to accounts whose LimitAccount resolution in SocietyResolutionMst is
    ''' dated on or before TillDate. With DistrictBank = 0, each row pairs a society account
    ''' (DistAcNo) with one of its member accounts (MemAcno, linked by societyAcno). With any other
    ''' DistrictBank value, each selected account stands for itself, so MemAcno equals DistAcNo.
    ''' </summary>
    Public Function GetSocietyWiseOverDueReport(ByRef blnData As Boolean, _
                                  ByVal mFAcType As Short, ByVal mTAcType As Short, _
                                  ByVal mFAcno As Double, ByVal mTAcNo As Double, _
                                  ByVal mworkingdate As Date, _
                                  ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Int32, _
                                  ByVal TillDate As Date, _
                                  Optional ByVal RepSubTitle As String = "", Optional ByVal mSummary As Short = 0, _
                                  Optional ByVal DistrictBank As Short = 0) As ReportDocument

        Dim mstrSQLQuery As String
        Dim mstrSelectionFormula As String
        Dim RptDoc As ReportDocument
        Dim dtTemp As DataTable = New DataTable
        Dim clsCallReport As clsCallReport = New clsCallReport
        Dim sSql As StringBuilder = New StringBuilder

        mstrSelectionFormula = String.Empty

        Try
            ' The ResolutionNo and ResolutionDate subqueries have no ORDER BY, so the query does
            ' not fix which active LimitAccount row supplies them when an account has several.
            If DBType = DataBaseTypeEnum.ORACLE Then
                If DistrictBank = 0 Then
                    ' DistrictBank and mSummary are emitted as constant columns so the report
                    ' layout can read which mode produced the data.
                    sSql.Append(" Select " & DistrictBank & " as DirectDistrictBank,  " & mSummary & " as Summary,a.code as CustCode, a.acno as DistAcNo,a.Name as DistName" _
                                & ",b.Acno as MemAcno,b.Name as MemName, ")
                    sSql.Append(" am.ClearBalance, ")
                    ' ResolutionNo falls back to 0 when the member has no LimitAccount row with
                    ' status other than 9. ResolutionDate on the next line has no fallback and
                    ' stays null in that case.
                    sSql.Append(" " & GetIsNullForSQL() & "((Select * From (select ResolutionNo   from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode)Where RowNum<=1),0)  as ResolutionNo, ")
                    sSql.Append(" (Select * from (select  ResolutionDate from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode)Where RowNum<=1 ) as ResolutionDate,l.loanMaturityDate ")
                    ' The inner derived table "a" holds the qualifying society accounts. Status 9
                    ' is excluded there, and a null status counts as 0, so such accounts stay in.
                    sSql.Append("            from LimitAccount la,SocietyResolutionMst sr, ")
                    sSql.Append(" (select c.code,a.acno,a.Name,at.alphacode,at.accountName ")
                    sSql.Append(" from accounts a ,accounttype at,customer c ")
                    sSql.Append("             where ")
                    ' Both BETWEEN ranges are inclusive. For example, mFAcno = 1001 and mTAcNo =
                    ' 1050 keep accounts 1001 through 1050.
                    sSql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    ' The maturity test sits inside the LEFT OUTER JOIN condition. Members with no
                    ' loan maturing before mworkingdate therefore still appear, with a null
                    ' loanMaturityDate, and are not dropped.
                    sSql.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.branchcode = " & mbranchcode & " and at.code between " _
                                & mFAcType & " and " & mTAcType & ")a ,accounts b left outer join Loandetails l on l.acno = b.acno and l.branchcode = b.branchcode and l.loanMaturityDate < '" & GetDateStringForSQL(mworkingdate, False) & "' " & ",Accountmaster am ")
                    sSql.Append(" where a.acno = b.societyAcno And b.acno = am.Acno ")
                    sSql.Append(" ")

                    ' The la and sr join is made on the society account a.acno, not the member, so
                    ' the TillDate cut applies to the society's resolution. The selected
                    ' ResolutionNo and ResolutionDate come from the member account b.
                    sSql.Append(" and am.branchcode = b.branchcode and b.BranchCode = " & mbranchcode & " and a.acno = la.acno and la.ResolutionNo = sr.Code " _
                                & " and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' and " & GetIsNullForSQL() & "(b.Status,0) <> 9 ")
                Else
                    ' The direct mode skips the society-member derived table and filters accounts
                    ' a straight away, with the same range, branch, status and resolution
                    ' conditions.
                    sSql.Append(" Select " & DistrictBank & " as DirectDistrictBank, " & mSummary & " as Summary,c.code as CustCode, a.acno as DistAcNo,a.Name as DistName" & _
                    ",a.Acno as MemAcno,a.Name as MemName, ")
                    sSql.Append(" am.ClearBalance, ")
                    sSql.Append(" " & GetIsNullForSQL() & "((Select * From (select  ResolutionNo   from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = a.BranchCode)Where RowNum<=1),0)  as ResolutionNo, ")
                    sSql.Append(" (SElect * from (select ResolutionDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = a.BranchCode)Where RowNum<=1)  as ResolutionDate,l.loanMaturityDate ")
                    sSql.Append("            from LimitAccount la,SocietyResolutionMst sr ")
                    sSql.Append(" , accounts a left outer join Loandetails l on l.acno = a.acno and l.branchcode = a.branchcode and l.loanMaturityDate < '" & GetDateStringForSQL(mworkingdate, False) & "' ")
                    sSql.Append(" ,accounttype at,customer c ,Accountmaster am where  ")
                    sSql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    sSql.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.branchcode = " & mbranchcode & " and at.code between " _
                                & mFAcType & " and " & mTAcType & " ")
                    sSql.Append(" and a.acno = am.Acno ")
                    sSql.Append(" and am.branchcode = a.branchcode and a.BranchCode = " & mbranchcode & " " & " and a.acno = la.acno and la.ResolutionNo = sr.Code " _
                                & " and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' and " & GetIsNullForSQL() & "(a.Status,0) <> 9 ")

                End If
            Else
                ' These two non-Oracle queries mirror the Oracle pair above, line for line, apart
                ' from TOP 1 in the resolution subqueries.
                If DistrictBank = 0 Then
                    sSql.Append(" Select " & DistrictBank & " as DirectDistrictBank,  " & mSummary & " as Summary,a.code as CustCode, a.acno as DistAcNo,a.Name as DistName" _
                                & ",b.Acno as MemAcno,b.Name as MemName, ")
                    sSql.Append(" am.ClearBalance, ")
                    sSql.Append(" " & GetIsNullForSQL() & "((select top 1 ResolutionNo   from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode),0)  as ResolutionNo, ")
                    sSql.Append(" (select top 1 ResolutionDate from  LimitAccount where acno=b.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = b.BranchCode)  as ResolutionDate,l.loanMaturityDate ")
                    sSql.Append("            from LimitAccount la,SocietyResolutionMst sr, ")
                    sSql.Append(" (select c.code,a.acno,a.Name,at.alphacode,at.accountName ")
                    sSql.Append(" from accounts a ,accounttype at,customer c ")
                    sSql.Append(" where ")
                    sSql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    sSql.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.branchcode = " & mbranchcode & " and at.code between " _
                                & mFAcType & " and " & mTAcType & ")a ,accounts b left outer join Loandetails l on  l.acno = b.acno and l.branchcode = b.branchcode and l.loanMaturityDate < '" & GetDateStringForSQL(mworkingdate, False) & "',Accountmaster am ")
                    sSql.Append(" where a.acno = b.societyAcno And b.acno = am.Acno ")
                    sSql.Append(" and am.branchcode = b.branchcode and b.BranchCode = " & mbranchcode & " and a.acno = la.acno and la.ResolutionNo = sr.Code " _
                                & " and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' and " & GetIsNullForSQL() & "(b.Status,0) <> 9 ")
                Else
                    sSql.Append(" Select " & DistrictBank & " as DirectDistrictBank, " & mSummary & " as Summary,c.code as CustCode, a.acno as DistAcNo,a.Name as DistName" & _
                            ",a.Acno as MemAcno,a.Name as MemName, ")
                    sSql.Append(" am.ClearBalance, ")
                    sSql.Append(" " & GetIsNullForSQL() & "((select top 1 ResolutionNo   from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = a.BranchCode),0)  as ResolutionNo, ")
                    sSql.Append(" (select top 1 ResolutionDate from  LimitAccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode = a.BranchCode)  as ResolutionDate,l.loanMaturityDate ")
                    sSql.Append("            from LimitAccount la,SocietyResolutionMst sr ")
                    sSql.Append(" , accounts a left outer join Loandetails l on l.acno = a.acno and l.branchcode = a.branchcode and l.loanMaturityDate < '" & GetDateStringForSQL(mworkingdate, False) & "',accounttype at,customer c ,Accountmaster am ")
                    sSql.Append("            where  ")
                    sSql.Append(" a.Actype = at.code and a.acno between " & mFAcno & " and " & mTAcNo & "  and a.CustomerNumber = c.Code ")
                    sSql.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.branchcode = " & mbranchcode & " and at.code between " _
                                & mFAcType & " and " & mTAcType & " ")
                    sSql.Append(" and a.acno = am.Acno ")
                    sSql.Append(" and am.branchcode = a.branchcode and a.BranchCode = " & mbranchcode & " " & " and a.acno = la.acno and la.ResolutionNo = sr.Code " _
                                & " and sr.ResolutionDate  <= '" & GetDateStringForSQL(TillDate, False) & "' and " & GetIsNullForSQL() & "(a.Status,0) <> 9 ")
                End If
            End If
            ' The StringBuilder holds exactly one of the four query shapes, chosen by DBType and
            ' then by DistrictBank.
            dtTemp = OpenDataTable(sSql.ToString, "", True)
            AddToLog("GetSocietyWiseOverDueReport", sSql.ToString)
            If dtTemp.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If

            'OverDueReport
            If mSummary = 0 Or mSummary = 1 Then
                If clsCallReport.GetReport(10241, RptFileTypeEnum.RPT, True) Then
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                    blnData = True
                    Return clsCallReport.m_Report
                End If
            Else
                ' If GetReport fails on either path, the method returns Nothing without setting
                ' blnData.
                If clsCallReport.GetReport(10252, RptFileTypeEnum.RPT, True) Then
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                    blnData = True
                    Return clsCallReport.m_Report
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, String.Concat("GetSocietyWiseOverDueReport"), g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists card transaction detail rows in an inclusive date range and counter-bank account
    ''' range, each carrying its header file's AutoNo and FileName and the counter account's name.
    ''' Unlike the other two methods, this one loads the layout before querying. If that load fails,
    ''' dtTemp stays the empty table created above, and the method takes the no-data path.
    ''' </summary>
    Public Function GetCustomerCardTransactionList(ByRef blnData As Boolean, ByVal mTrnType As Short, _
                                 ByVal mFAcNo As Double, ByVal mTAcNo As Double, ByVal mFTrndate As Date, _
                                 ByVal mTTrndate As Date, ByVal MRepTitle As String, ByVal mworkingdate As Date, _
                                 ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Int32) As ReportDocument
        Dim mstrSQLQuery As String
        Dim mstrSelectionFormula As String
        Dim RptDoc As ReportDocument
        Dim dtTemp As DataTable = New DataTable
        Dim clsCallReport As clsCallReport = New clsCallReport
        Dim strRptCaption As String

        mstrSelectionFormula = String.Empty

        Try

            If clsCallReport.GetReport(10242, RptFileTypeEnum.CR, True) Then

                ' mTrnType = 11 adds no status filter, mTrnType = 3 adds " and c.Status <> 0", and
                ' any other value matches that status exactly; for example, 2 gives " and c.Status
                ' = 2".
                If mTrnType <> 11 Then
                    mstrSelectionFormula = " and c.Status " & IIf(mTrnType = 3, " <> 0 ", " = " & mTrnType & "") & ""
                End If

                ' The accounts join is a LEFT OUTER JOIN, so detail rows whose CounterBankAccount
                ' has no accounts row still appear, with a null Name. Ordering by HeaderAutoNo
                ' keeps each header file's rows together.
                mstrSQLQuery = " Select ct.AutoNo as HAuto,ct.FileName,a.Name," & dbHelper.GetFieldNames("CardTrnDetailFile", "C") & _
                   " from CardTrnDetailFile C  left outer join accounts a on a.acno = c.CounterBankAccount " & _
                   " inner join CardTrnHeaderFile CT on Ct.AutoNo = c.HeaderAutoNo  Where c.Trndate Between '" & GetDateStringForSQL(mFTrndate, False) & "' " & _
                   " and '" & GetDateStringForSQL(mTTrndate, False) & "' " & " And c.CounterBankAccount Between " & mFAcNo & " and " & mTAcNo & " " & mstrSelectionFormula & " order by c.HeaderAutoNo "

                dtTemp = OpenDataTable(mstrSQLQuery, "", True)
            End If
            AddToLog("GetCustomerCardTransactionList", mstrSQLQuery)
            If dtTemp.Rows.Count = 0 Then
                ' The report was already loaded before the query ran, so it is closed and disposed
                ' here when no rows come back, before Nothing is returned.
                If clsCallReport.m_Report IsNot Nothing Then clsCallReport.m_Report.Close() : clsCallReport.m_Report.Dispose()
                blnData = False : Return Nothing
            End If

            ' This layout uses the header object names txtRepTitle, txtbankname and txtuserid, not
            ' the names used by the other two methods.
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = MRepTitle
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            blnData = True
            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, String.Concat("GetCustomerCardTransactionList"), g_modName, True)
        End Try
    End Function

End Class
